' Stand-in for CCWin.SkinMain, the form of the CSkin skin library (CSkin.dll), which no registry
' serves: only what Form1 uses, a plain borderless Form.
Namespace CCWin
    Public Class SkinMain
        Inherits System.Windows.Forms.Form

        Public Sub New()
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        End Sub
    End Class
End Namespace
