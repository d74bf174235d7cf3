' Stand-in for DevExpress.XtraEditors (the DevExpress WinForms suite is not served by any
' registry): XtraForm is a plain Windows Forms form and LabelControl a label that takes its font
' from Appearance when Appearance.Options.UseFont is set.
Namespace XtraEditors

    Public Class XtraForm
        Inherits Form
    End Class

    Public Class LabelControl
        Inherits Label

        Public ReadOnly Property Appearance As New Utils.AppearanceObject

        Public Sub New()
            AutoSize = True
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            If Appearance.Options.UseFont AndAlso Appearance.Font IsNot Nothing Then Font = Appearance.Font
            MyBase.OnHandleCreated(e)
        End Sub
    End Class

End Namespace
