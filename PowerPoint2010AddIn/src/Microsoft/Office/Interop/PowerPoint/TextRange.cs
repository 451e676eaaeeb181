/*
 * Declares a COM-imported interface through which managed code reads and edits a span of text in
 * the host's object model. No logic lives here: each member is a binding that the runtime forwards
 * by its dispatch ID, and MarshalAs attributes fix how strings and object references cross the COM
 * boundary.
 */
namespace Microsoft.Office.Interop.PowerPoint
{
    /// <summary>
    /// The Guid must match the interface ID the host registers, because ComImport means the runtime
    /// supplies no implementation and obtains this type from a COM object by querying that ID.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
	[System.Runtime.InteropServices.Guid("9149348F-5A91-11CF-8700-00AA0060263B")]
    [System.Reflection.DefaultMember("Text")]
    public interface TextRange : Collection, System.Collections.IEnumerable
    {
        /// <summary>
        /// Marshaled as an IDispatch pointer, so callers receive an untyped object and must cast it
        /// to the container type they expect.
        /// </summary>
        object Parent
        {
            [System.Runtime.InteropServices.DispId(2002)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
        }

        int Length
        {
            [System.Runtime.InteropServices.DispId(2005)]
            get;
        }

		/// <summary>
		/// When Start or Length is left out, the compiler passes the declared default of -1 for it.
		/// </summary>
		[System.Runtime.InteropServices.DispId(2013)]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		Microsoft.Office.Interop.PowerPoint.TextRange Characters([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(-1)] int Start, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(-1)] int Length);

        /// <summary>
        /// DispId 0 makes this the dispatch default member, matching the DefaultMember attribute
        /// above, and both get and set marshal the value as a BSTR.
        /// </summary>
        string Text
        {
            [System.Runtime.InteropServices.DispId(0)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        	[System.Runtime.InteropServices.DispId(0)]
			[param: System.Runtime.InteropServices.In]
			[param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        Microsoft.Office.Interop.PowerPoint.Font Font
        {
            [System.Runtime.InteropServices.DispId(2022)]
			[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
		
		/// <summary>
		/// Omitted arguments become After 0 and msoFalse for MatchCase and WholeWords, so a bare
		/// call passes false for both matching options.
		/// </summary>
		[System.Runtime.InteropServices.DispId(2034)]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		Microsoft.Office.Interop.PowerPoint.TextRange Replace([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FindWhat, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ReplaceWhat, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)] int After, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(Microsoft.Office.Core.MsoTriState.msoFalse)] Microsoft.Office.Core.MsoTriState MatchCase, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(Microsoft.Office.Core.MsoTriState.msoFalse)] Microsoft.Office.Core.MsoTriState WholeWords);

	}
}
