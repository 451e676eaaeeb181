Namespace XM8OutlookAddIn
''' <summary>
''' Converts an image of the add-in for Office, which takes an IPictureDisp, as WordRibbon's
''' ConvertImage does. The class derives from AxHost only to reach GetIPictureDispFromPicture.
''' </summary>
Friend NotInheritable Class PictureConverter
    Inherits System.Windows.Forms.AxHost

    Private Shared ReadOnly fImages As New System.Resources.ResourceManager("XM8OutlookAddIn.Resources", GetType(PictureConverter).Assembly)

    Private Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Shared Function ResourcePictureDisp(ByVal name As String) As stdole.IPictureDisp
        Return CType(GetIPictureDispFromPicture(CType(fImages.GetObject(name), System.Drawing.Image)), stdole.IPictureDisp)
    End Function

End Class
End Namespace
