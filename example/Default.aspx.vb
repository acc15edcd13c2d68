''' <summary>
''' Writes the example questionnaire: each question of the format, in its order, through the
''' HtmlObjects method of its kind, then the scripts that the methods hand back. Query string:
''' IdCabecera (the filled form), modo (a HtmlGenEnum name, Registro when absent) and print=1.
''' </summary>
Public Class _Default
    Inherits Page

    ''' <summary>
    ''' Receives the whole page body in one assignment at the end of OnLoad.
    ''' </summary>
    Protected litPreguntas As Literal

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' A missing IdCabecera becomes 0, and a non-numeric one makes CInt throw.
        Dim IdCabecera As Integer = CInt(If(Request.QueryString("IdCabecera"), "0"))
        ' Enum.Parse matches names case-sensitively, so an unknown modo such as "registro" throws
        ' ArgumentException.
        Dim tipo As HtmlGenEnum = [Enum].Parse(GetType(HtmlGenEnum), If(Request.QueryString("modo"), "Registro"))
        ' Only the exact value "1" turns print mode on.
        Dim print As Boolean = Request.QueryString("print") = "1"
        Dim html As New HtmlObjects
        ' The option methods add their scripts to strScript. It gathers the scripts of every
        ' question and is written once after the loop.
        Dim strScript As String = ""
        ' The whole table also goes to the V2 methods, which number the questions named in a
        ' calculation by their row in it. It must therefore keep NroPregunta order.
        Dim dtPreguntas As DataTable = ObtenerPreguntas()
        Dim sb As New StringBuilder

        ' In print mode the page starts with empty boxes for the PTID and the visit date.
        If print Then
            sb.Append("<p>PTID: " & html.getPTID() & "</p><p>Fecha de visita: " & html.getFechaVisita() & "</p>")
        End If

        For Each row As DataRow In dtPreguntas.Rows
            Dim f As String = row("IdFormato").ToString()
            Dim s As String = row("IdSeccion").ToString()
            Dim p As String = row("IdPregunta").ToString()
            Dim nem As String = row("IdNemotecnico").ToString()
            Dim conRespuesta As Boolean = False
            ' These are fresh for each question. GetUbigeo hands back the saved province and
            ' district codes through these two variables.
            Dim CodProvincia As String = ""
            Dim CodDistrito As String = ""

            sb.Append("<div class=""pregunta""><p>" & nem & "</p>")
            ' A Tipo outside these cases leaves an empty div holding only the IdNemotecnico
            ' heading.
            Select Case row("Tipo").ToString()
                Case "GetListRadio"
                    sb.Append(html.GetListRadio(f, s, p, nem, print, tipo, IdCabecera, strScript, conRespuesta, "01", OptionMode.Vertical, 0))
                Case "GetListRadioV2"
                    sb.Append(html.GetListRadioV2(dtPreguntas, f, s, p, nem, print, tipo, IdCabecera, strScript, conRespuesta, "01", OptionMode.Horizontal, 2))
                Case "GetOpcionesMultiples"
                    sb.Append(html.GetOpcionesMultiples(f, s, p, nem, print, tipo, IdCabecera, strScript, conRespuesta, "01", OptionMode.Horizontal, 2))
                Case "GetOpcionesMultiplesV2"
                    sb.Append(html.GetOpcionesMultiplesV2(dtPreguntas, f, s, p, nem, print, tipo, IdCabecera, strScript, conRespuesta, "01", OptionMode.Vertical, 0))
                Case "GetDistritosLima"
                    sb.Append(html.GetDistritosLima(f, s, p, nem, print, tipo, IdCabecera, conRespuesta, 1, False))
                Case "GetUbigeo"
                    sb.Append(html.GetUbigeo(f, s, p, nem, print, tipo, IdCabecera, conRespuesta, CodProvincia, CodDistrito))
                Case "GetCombo"
                    ' CInt of a NULL IdCombo throws, so every GetCombo row of PreguntaEjemplo
                    ' needs an IdCombo. GetCombo itself rejects 0 with ArgumentException.
                    sb.Append(html.GetCombo(f, s, p, nem, print, tipo, IdCabecera, conRespuesta, 1, CInt(row("IdCombo")), "01"))
                Case "GetGenero"
                    sb.Append(html.GetGenero(f, s, p, nem, print, tipo, IdCabecera, strScript, conRespuesta, "01"))
                Case "GetDateTime"
                    sb.Append(html.GetDateTime(f, s, p, nem, print, tipo, IdCabecera, 18, conRespuesta, 1))
                Case "GetNumerico"
                    sb.Append(html.GetNumerico(f, s, p, nem, 6, 3, 0, print, tipo, IdCabecera, conRespuesta, 1, 1))
                Case "GetComentario"
                    sb.Append(html.GetComentario(f, s, p, nem, 40, 100, print, tipo, IdCabecera, conRespuesta, 0, ""))
                Case "GetTextoLibre"
                    sb.Append(html.GetTextoLibre(f, s, p, nem, 4, 500, print, tipo, IdCabecera, conRespuesta, 0))
                Case "GetListPITLibres"
                    sb.Append(html.GetListPITLibres(f, s, p, nem, print, tipo, IdCabecera, 1, 1, conRespuesta, 0))
            End Select
            sb.Append("</div>")
        Next

        ' The scripts follow all question markup, so a script that touches another question finds
        ' that question's elements already written.
        sb.Append(strScript)
        litPreguntas.Text = sb.ToString()
    End Sub

    ''' <summary>
    ''' The questions of the example format in their order, with the method that renders each.
    ''' </summary>
    Private Function ObtenerPreguntas() As DataTable
        Dim dt As New DataTable
        Using cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("ClassBusiness").ConnectionString)
            ' The inner join keeps only the questions listed in PreguntaEjemplo, in NroPregunta
            ' order. It uses the same "ClassBusiness" connection string as the business layer.
            Using da As New NpgsqlDataAdapter("SELECT p.IdFormato, p.IdSeccion, p.IdPregunta, p.IdNemotecnico, e.Tipo, e.IdCombo " & _
                                              "FROM PreguntaEjemplo e JOIN Pregunta p ON p.IdPregunta = e.IdPregunta ORDER BY p.NroPregunta", cn)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

End Class
