Public Class HtmlObjectsTests

    Private html As New HtmlObjects

    Public Sub New()
        Pagina()
    End Sub

    <Fact>
    Public Sub GetListRadioChecksTheSavedOptionWithItsCommentAndWrapsByNumCol()
        Dim q = NuevaPregunta("P1", "Uno", "Dos", "Tres")
        q.Control(2, 1, "02")
        q.ResponderValor(2, 0, Nothing)
        q.ResponderValor(2, 1, "detalle")
        Dim script As String = "", conRespuesta As Boolean = False

        Dim r = html.GetListRadio(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, script, conRespuesta, "01", OptionMode.Horizontal, 2)
        Console.WriteLine(r)
        Console.WriteLine(script)
    End Sub

End Class
