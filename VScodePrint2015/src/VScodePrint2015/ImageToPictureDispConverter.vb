Imports Support

Namespace VScodePrint2015
''' <summary>
''' Subclasses AxHost only to reach its protected shared GetIPictureDispFromPicture, which turns an
''' Image into an OLE picture.
''' </summary>
Public Class ImageToPictureDispConverter
    Inherits System.Windows.Forms.AxHost

    '
    ' To ensure that AxHost functions properly, 
    ' define the proper constructor.

    Friend Sub New()
        MyBase.New(ResourceLoader.kr(20256))
    End Sub

    Friend Function imageToPictureDisp(ByVal image As Image) As stdole.IPictureDisp

        Return CType(AxHost.GetIPictureDispFromPicture(image), stdole.IPictureDisp)
    End Function
End Class
End Namespace
