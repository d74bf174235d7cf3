' Stand-in for DevExpress.XtraSplashScreen and DevExpress.Xpo (the DevExpress suite is not served
' by any registry).
Namespace XtraSplashScreen

    ''' <summary>
    ''' The wait form: SetWaitFormDescription keeps the text it is given in Descricao.
    ''' </summary>
    Public Class SplashScreenManager
        Public Shared ReadOnly Property [Default] As New SplashScreenManager

        Public ReadOnly Property Descricao As String = String.Empty

        Public Sub SetWaitFormDescription(pstrDescricao As String)
            _Descricao = pstrDescricao
        End Sub
    End Class

End Namespace

Namespace Xpo

    ''' <summary>
    ''' The XPO data layer of the running program; Nothing until one is assigned.
    ''' </summary>
    Public Class XpoDefault
        Public Shared Property DataLayer As Object
    End Class

End Namespace
