// Stand-in for the VSTO runtime (Microsoft.Office.Tools.*, Microsoft.VisualStudio.Tools.
// Applications.Runtime): the add-in base class that a host starts, its factory and the pieces
// that the generated code of an add-in calls.
using System;
using Microsoft.Office.Core;

namespace Microsoft.VisualStudio.Tools.Applications.Runtime
{
    // Marks the class that the host constructs when it loads the add-in.
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class StartupObjectAttribute : Attribute
    {
        public StartupObjectAttribute(int index)
        {
        }
    }
}

namespace Microsoft.Office.Tools
{
    public interface ICachedDataProvider
    {
        bool IsCacheInitialized { get; }

        void FillCachedData(object component);

        void StartCaching(object component, string memberName);

        void StopCaching(object component, string memberName);

        bool IsCached(object component, string memberName);

        bool NeedsFill(object component, string memberName);
    }

    public class CustomTaskPaneCollection : IDisposable
    {
        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        public void Dispose()
        {
        }
    }

    public class Factory
    {
        public Ribbon.RibbonFactory GetRibbonFactory()
        {
            return new Ribbon.RibbonFactory();
        }

        /// <summary>
        /// Every argument is ignored and the collection holds no panes, unlike the VSTO factory,
        /// which ties the collection to the add-in and its host.
        /// </summary>
        public CustomTaskPaneCollection CreateCustomTaskPaneCollection(IServiceProvider serviceProvider, object container, string primaryCookie, string identifier, object containerComponent)
        {
            return new CustomTaskPaneCollection();
        }
    }

    // The host calls Initialize, InitializeDataBindings and FinishInitialization, asks for
    // services through RequestService and ends with OnShutdown.
    public class AddInBase
    {
        private readonly IServiceProvider fServiceProvider;

        public AddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
        {
            fServiceProvider = serviceProvider;
        }

        public event EventHandler Startup;

        public event EventHandler Shutdown;

        // No data cache is kept for an add-in.
        public ICachedDataProvider DataHost => null;

        protected virtual void Initialize()
        {
        }

        protected virtual void InitializeDataBindings()
        {
        }

        protected virtual void FinishInitialization()
        {
        }

        protected virtual void OnStartup()
        {
            Startup?.Invoke(this, EventArgs.Empty);
        }

        protected virtual void OnShutdown()
        {
            Shutdown?.Invoke(this, EventArgs.Empty);
        }

        protected virtual object RequestService(Guid serviceGuid)
        {
            return serviceGuid == typeof(IRibbonExtensibility).GUID ? CreateRibbonExtensibilityObject() : null;
        }

        protected virtual IRibbonExtensibility CreateRibbonExtensibilityObject()
        {
            return null;
        }

        protected T GetHostItem<T>(Type type, string primaryCookie)
        {
            return (T)fServiceProvider.GetService(type);
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }
}

namespace Microsoft.Office.Tools.Word
{
    public class ApplicationFactory : Factory
    {
    }
}

namespace Microsoft.Office.Tools.Ribbon
{
    public class RibbonFactory
    {
    }

    public class RibbonCollectionBase
    {
        public RibbonCollectionBase(RibbonFactory factory)
        {
        }

        // The ribbons of one explorer or inspector; the add-in's ribbons are the same for each.
        public T GetRibbonContextCollection<T>(object context)
        {
            return (T)(object)this;
        }
    }
}

namespace Microsoft.Office.Tools.Outlook
{
    public class Factory : Microsoft.Office.Tools.Factory
    {
    }

    public interface IFormRegion
    {
    }

    public class FormRegionCollectionBase
    {
        public FormRegionCollectionBase(System.Collections.Generic.IList<IFormRegion> list)
        {
        }
    }

    // An Outlook add-in has no form regions here.
    public class OutlookAddInBase : AddInBase
    {
        public OutlookAddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
            : base(factory, serviceProvider, primaryCookie, identifier)
        {
        }

        public System.Collections.Generic.IList<IFormRegion> GetFormRegions()
        {
            return new System.Collections.Generic.List<IFormRegion>();
        }

        public object GetFormRegions(object window, Type formRegionCollectionType)
        {
            return Activator.CreateInstance(formRegionCollectionType, GetFormRegions());
        }
    }
}
