''' <summary>
''' One test for each question kind that HtmlObjects renders, through the business layer on the
''' real database.
''' </summary>
Public Class HtmlObjectsTests

    ''' <summary>
    ''' Each test gets a new instance, so these start as a fresh HtmlObjects, "" and False. The
    ''' methods write back into script and conRespuesta, so within one test each call sees what the
    ''' earlier calls left.
    ''' </summary>
    Private html As New HtmlObjects
    Private script As String = ""
    Private conRespuesta As Boolean = False

    Public Sub New()
        ' Only the side effect is used: HttpContext.Current must be set before anything renders.
        Pagina()
    End Sub

    ''' <summary>
    ''' Only the IdPregunta column is filled. The V2 methods number questions by their row here, so
    ''' q2 as the second argument becomes "#2" in the calculation mark, and a question missing from
    ''' the table becomes "#0".
    ''' </summary>
    Private Shared Function Preguntas(ByVal ParamArray qs As Pregunta()) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("IdPregunta", GetType(Guid))
        For Each q As Pregunta In qs
            dt.Rows.Add(q.IdPregunta)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Adds one calculation with IdOrden 1 whose expression refers to otra. The tipo and IdValorP
    ''' values go into the CalculoPregunta row.
    ''' </summary>
    Private Shared Sub Calculo(ByVal q As Pregunta, ByVal expresion As String, ByVal tipo As String, ByVal otra As Pregunta, ByVal IdValorP As Object)
        Ejecutar("INSERT INTO Calculo VALUES (@p0, @p1, @p2, 1, @p3)", q.IdFormato, q.IdSeccion, q.IdPregunta, expresion)
        Ejecutar("INSERT INTO CalculoPregunta VALUES (@p0, @p1, @p2, 1, @p3, @p4, @p5)", q.IdFormato, q.IdSeccion, q.IdPregunta, tipo, otra.IdPregunta, IdValorP)
    End Sub

    <Fact>
    Public Sub GetListRadioChecksTheSavedOptionWithItsCommentAndWrapsByNumCol()
        ' Option 2 gets a text-box field (action "02") as control 1. Then come the saved choice 2
        ' and that field's comment.
        Dim q = NuevaPregunta("P1", "Uno", "Dos", "Tres")
        q.Control(2, 1, "02")
        q.ResponderValor(2, 0, Nothing)
        q.ResponderValor(2, 1, "detalle")

        ' Horizontal with NumCol 2 wraps the three options into two rows: options 1 and 2, then
        ' option 3.
        Dim r = Plano(html.GetListRadio(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, script, conRespuesta, "01", OptionMode.Horizontal, 2))

        ' The saved option keeps its handler and gains checked, while the other two stay
        ' unchecked.
        Assert.Contains("value=""2"" onClick=""radiobuttonactiva_txt(P1, 2);"" checked=""checked"" />", r)
        Assert.Equal(1, Cuenta(r, "checked="))
        Assert.Contains("id=""tdP1_t2_1"" size=""20"" maxlength=""30"" value=""detalle""", r)
        ' The field is followed by an alert image whose id uses "e" where the box uses "t".
        Assert.Contains("<img id=""tdP1_e2_1"" src=""/images/alert.png""", r)
        Assert.Equal(2, Cuenta(r, "<tr>"))
        ' The tempered pattern keeps tdP1_2 in the first row, before any tr closes.
        Assert.Matches("<tr><td><input id=""tdP1_1""((?!tr>).)*tdP1_2((?!tr>).)*</tr><tr><td><input id=""tdP1_3""", r)
        Assert.True(conRespuesta)
    End Sub

    <Fact>
    Public Sub GetListRadioV2ReplacesTheDateMarkAndACalculationOfThisFormat()
        ' "###" in a Glosa becomes the date three months back. The expression becomes the
        ' referenced question's mark, built as "#" plus q2's row in the table, a dot and IdValorP
        ' 3.
        Dim q = NuevaPregunta("P1", "Desde ### (P2 * 2)")
        Dim q2 = NuevaPregunta("P2", "Otra")
        Calculo(q, "P2 * 2", "ACTUAL", q2, 3)

        Dim r = Plano(html.GetListRadioV2(Preguntas(q, q2), q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))

        ' The expected date uses the current culture's short date pattern.
        Assert.Contains("&nbsp;Desde " & Date.Now.AddMonths(-3).ToShortDateString() & " ( _____p.#2.3  * 2)&nbsp;", r)
        Assert.Contains("( _____p.#0.3  * 2)", html.GetListRadioV2(Preguntas(q), q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
    End Sub

    <Fact>
    Public Sub GetOpcionesMultiplesChecksEverySavedOptionWithItsComment()
        ' Option 3 carries the field. Options 1 and 3 are saved, plus the field's comment "otro".
        Dim q = NuevaPregunta("P1", "Uno", "Dos", "Tres")
        q.Control(3, 1, "02")
        q.ResponderValor(1, 0, Nothing)
        q.ResponderValor(3, 0, Nothing)
        q.ResponderValor(3, 1, "otro")

        Dim r = Plano(html.GetOpcionesMultiples(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))

        Assert.Matches("id=""tdP1_1"" type=""checkbox"" class=""chebox""[^>]*checked=""checked""", r)
        Assert.Matches("id=""tdP1_3"" type=""checkbox""[^>]*checked=""checked""", r)
        Assert.Equal(2, Cuenta(r, "checked="))
        Assert.Contains("id=""tdP1_t3_1"" size=""20"" maxlength=""30"" value=""otro""", r)
        ' Vertical puts each option on its own row.
        Assert.Equal(3, Cuenta(r, "<tr>"))
        ' A saved option's handler is replayed into script with "this.checked" turned into true
        ' and the names lowercased: P1 becomes p1.
        Assert.Contains("opcionmultiple_txt(true, p1, 1);", script)
        Assert.True(conRespuesta)
    End Sub

    <Fact>
    Public Sub GetOpcionesMultiplesV2ReplacesACalculationOfAnotherFormat()
        ' q refers to P9, which is moved to NroPregunta 7 and left out of the table.
        Dim q = NuevaPregunta("P1", "Total P9")
        Dim otra = NuevaPregunta("P9", "Otra")
        Ejecutar("UPDATE Pregunta SET NroPregunta = 7 WHERE IdPregunta = @p0", otra.IdPregunta)
        ' With Tipo "OTRO CASI" and no IdValorP, the expected mark is "#" plus the other
        ' question's NroPregunta, with no dot part.
        Calculo(q, "P9", "OTRO CASI", otra, Nothing)

        Dim r = Plano(html.GetOpcionesMultiplesV2(Preguntas(q), q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Horizontal, 0))

        ' The V2 checkboxes carry the class "textbox".
        Assert.Contains("type=""checkbox"" class=""textbox""", r)
        Assert.Contains("&nbsp;Total  _____p.#7 &nbsp;", r)
    End Sub

    <Fact>
    Public Sub GetDistritosLimaListsTheProvinceOrTheWholeDepartment()
        Ubigeos()
        ' Passing no Glosa creates a question with no options. It is answered in Respuesta with
        ' Ancon's code.
        Dim q = NuevaPregunta("P1")
        q.Responder("001150102")

        ' The last argument chooses the province (False) or the whole department (True).
        Dim provincia = Plano(html.GetDistritosLima(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 0, False))
        Dim departamento = Plano(html.GetDistritosLima(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 0, True))

        Assert.Contains("<option value=""001150102"" selected=""selected"">Ancon</option>", provincia)
        Assert.Contains("001150101", provincia)
        Assert.DoesNotContain("Huaral", provincia)
        Assert.Contains("<option value=""001150601"">Huaral</option>", departamento)
        Assert.DoesNotContain("Bellavista", departamento)
        Assert.True(conRespuesta)
    End Sub

    <Fact>
    Public Sub GetUbigeoSelectsTheSavedDepartmentAndHandsBackTheOtherCodes()
        Ubigeos()
        Dim q = NuevaPregunta("P1")
        ' Department, province and district are saved under IdControl 0, 1 and 2 of option 1.
        q.ResponderValor(1, 0, "00115")
        q.ResponderValor(1, 1, "0011501")
        q.ResponderValor(1, 2, "001150101")
        Dim provincia As String = "", distrito As String = ""

        ' Only the department select is rendered. The province and district codes come back
        ' through the two ByRef strings.
        Dim r = Plano(html.GetUbigeo(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, conRespuesta, provincia, distrito))

        Assert.Contains("<option value=""00115"" selected=""selected"">Lima</option>", r)
        Assert.Contains("<option value=""00107"">Callao</option>", r)
        Assert.DoesNotContain("0011501", r)
        Assert.Equal("0011501", provincia)
        Assert.Equal("001150101", distrito)
    End Sub

    <Fact>
    Public Sub GetComboListsTheEntriesInTheLanguageAndRequiresIdCombo()
        ' Combo 10 has entries in two languages, and asking for "02" must show only Yes/Nope.
        Ejecutar("INSERT INTO Parametro VALUES (10, '01', '1', 'Sí'), (10, '01', '2', 'No'), (10, '02', '1', 'Yes'), (10, '02', '2', 'Nope') ON CONFLICT DO NOTHING")
        Dim q = NuevaPregunta("P1")
        q.Responder("2")

        Dim r = Plano(html.GetCombo(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 1, 10, "02"))

        Assert.Contains("<option value=""1"">Yes</option><option value=""2"" selected=""selected"">Nope</option>", r)
        Assert.DoesNotContain("Sí", r)
        Assert.Contains("id=""tdP1_txt""", r)
        ' Nothing passed for the Integer IdCombo arrives as 0. GetCombo rejects that with an
        ' ArgumentException naming IdCombo.
        Dim ex = Assert.Throws(Of ArgumentException)(Function() html.GetCombo(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 1, Nothing, "02"))
        Assert.Equal("IdCombo", ex.ParamName)
    End Sub

    <Fact>
    Public Sub GetGeneroNamesBothInTheLanguageAndChecksTheSavedOne()
        Dim q = NuevaPregunta("P1")
        ' The gender is read from RespuestaValor, as option 2 with IdControl 0.
        q.ResponderValor(2, 0, Nothing)

        ' Language "02" names both choices in English.
        Dim r = Plano(html.GetGenero(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, script, conRespuesta, "02"))

        Assert.Contains("&nbsp;Male&nbsp;", r)
        Assert.Contains("&nbsp;Female&nbsp;", r)
        Assert.Contains("value=""2"" checked=""checked""", r)
        Assert.Equal(1, Cuenta(r, "checked="))
    End Sub

    <Fact>
    Public Sub GetDateTimePreselectsTheSavedDate()
        Dim q = NuevaPregunta("P1")
        ' The date is saved as dd/mm/yyyy text. "07/03/1985" preselects day 07, month 03 and year
        ' 1985, three selections in all.
        q.Responder("07/03/1985")

        Dim r = Plano(html.GetDateTime(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, 18, conRespuesta, 1))

        Assert.Contains("id=""tdP1_t"" readonly=""readonly"" value=""07/03/1985""", r)
        ' With 18, the year list begins 18 years before the current one.
        Assert.Contains("<option value=""aaaa"">aaaa</option><option value=""" & (Date.Now.Year - 18) & """>", r)
        Assert.Contains("<option value=""1985"" selected=""selected"">", r)
        Assert.Contains("<option value=""03"" selected=""selected"">", r)
        Assert.Contains("<option value=""07"" selected=""selected"">", r)
        Assert.Equal(3, Cuenta(r, "selected="))
        Assert.Contains("id=""tdP1_dat""", r)
        Assert.True(conRespuesta)
        ' Passing 0 instead of 18 makes the list start at the current year, so a date in this year
        ' can be preselected.
        Dim h = NuevaPregunta("P2")
        h.Responder("01/02/" & Date.Now.Year)
        Assert.Contains("<option value=""" & Date.Now.Year & """ selected=""selected"">", html.GetDateTime(h.F, h.S, h.P, "P2", False, HtmlGenEnum.EdicionEnable, 1, 0, conRespuesta, 1))
    End Sub

    <Fact>
    Public Sub GetNumericoShowsTheSavedNumberWithItsScripts()
        Dim q = NuevaPregunta("P1")
        q.Responder("42")

        ' The 2 decimals appear as extractNumber's second argument. With both trailing arguments
        ' 0, no "_txt" element is written.
        Dim r = Plano(html.GetNumerico(q.F, q.S, q.P, "P1", 6, 3, 2, False, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 0, 0))

        Assert.Contains("onkeyup=""extractNumber(this,2,false);"" onblur=""extractNumber(this,2,false);parse(this,0);"" value=""42""", r)
        Assert.DoesNotContain("_txt", r)
    End Sub

    <Fact>
    Public Sub GetComentarioShowsTheDefaultTextWhenNothingIsSaved()
        Dim q = NuevaPregunta("P1")

        ' In Registro with nothing saved, the default text fills the box, and onFocus clears it
        ' while it is still unchanged.
        Dim r = Plano(html.GetComentario(q.F, q.S, q.P, "P1", 30, 50, False, HtmlGenEnum.Registro, 1, conRespuesta, 0, "Ninguno"))

        Assert.Contains("value=""Ninguno"" onFocus=""if(this.value == &#39;Ninguno&#39;) {this.value = &#39;&#39;;}""", r)
        ' Nothing is saved, so the flag stays False.
        Assert.False(conRespuesta)
    End Sub

    <Fact>
    Public Sub GetTextoLibreEncodesTheSavedText()
        Dim q = NuevaPregunta("P1")
        q.Responder("a < b & c")

        ' The saved text is HTML-encoded inside the textarea, and limitText gets the 200 limit.
        Dim r = Plano(html.GetTextoLibre(q.F, q.S, q.P, "P1", 4, 200, False, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 1))

        Assert.Contains("rows=""4"" onKeyUp=""limitText(this, &#39;200&#39;);""", r)
        Assert.Contains(">a &lt; b &amp; c</textarea>", r)
        Assert.Contains("id=""tdP1_txt""", r)
    End Sub

    <Fact>
    Public Sub GetListPITLibresListsTheFreeIdsOfTheSiteAndProject()
        ' Of four participants, only 1 and 4 are unassigned at site 5 and project 9. Number 4 is
        ' the saved answer.
        Ejecutar("INSERT INTO Participante VALUES (1, 'PT0001', 5, 9, false), (2, 'PT0002', 5, 9, true), (3, 'PT0003', 6, 9, false), (4, 'PT0004', 5, 9, false) ON CONFLICT DO NOTHING")
        Dim q = NuevaPregunta("P1")
        q.Responder("4")

        Dim r = Plano(html.GetListPITLibres(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, 5, 9, conRespuesta, 0))

        Assert.Contains("<option value=""1"">PT0001</option><option value=""4"" selected=""selected"">PT0004</option>", r)
        Assert.DoesNotContain("PT0002", r)
        Assert.DoesNotContain("PT0003", r)
    End Sub

    <Fact>
    Public Sub GetPTIDAndGetFechaVisitaWriteOneCharacterBoxes()
        ' The PTID is written as 12 one-character boxes.
        Assert.Equal(12, Cuenta(html.getPTID(), "<input class=""textboxPTID"" type=""text"" size=""1"" maxlength=""1"" />"))
        Dim fecha = html.getFechaVisita()
        Assert.Equal(6, Cuenta(fecha, "<input class=""textboxPTID"""))
        ' The visit date is three pairs of one-character boxes separated by " / ".
        Assert.Matches("^(<input [^>]*/>){2} / (<input [^>]*/>){2} / (<input [^>]*/>){2}$", fecha)
    End Sub

    ' The rules that the jobs above rest on.

    <Fact>
    Public Sub RegistroReadsNoSavedAnswer()
        ' Both a RespuestaValor choice and a Respuesta value are saved, yet Registro must show
        ' neither.
        Dim q = NuevaPregunta("P1", "Uno", "Dos")
        q.ResponderValor(2, 0, Nothing)
        q.Responder("7")

        Dim radio = Plano(html.GetListRadio(q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
        Dim multiple = Plano(html.GetOpcionesMultiples(q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
        Dim numero = Plano(html.GetNumerico(q.F, q.S, q.P, "P1", 6, 3, 0, False, HtmlGenEnum.Registro, 1, conRespuesta, 0, 1))
        Dim texto = Plano(html.GetTextoLibre(q.F, q.S, q.P, "P1", 4, 200, False, HtmlGenEnum.Registro, 1, conRespuesta, 0))
        Dim fecha = Plano(html.GetDateTime(q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, 18, conRespuesta, 0))

        ' The default handlers stay, and nothing is checked, selected or given a value. No script
        ' is gathered and conRespuesta stays False.
        Assert.Contains("value=""2"" onClick=""radiobuttonactiva_txt(P1, 2);"" />", radio)
        Assert.Contains("value=""2"" onClick=""opcionmultiple_txt(this.checked, P1, 2);"" />", multiple)
        Assert.DoesNotContain("checked=", radio & multiple)
        Assert.DoesNotContain("value=", numero)
        Assert.Contains("></textarea>", texto)
        Assert.Contains("value=""dd/mm/aaaa""", fecha)
        Assert.DoesNotContain("selected=", fecha)
        Assert.False(conRespuesta)
        Assert.Equal("", script)
    End Sub

    <Fact>
    Public Sub SoloLecturaCancelsClicksAndLocksTheFields()
        Ubigeos()
        ' Option 1 is saved for the option questions, and "5" for the value questions.
        Dim q = NuevaPregunta("P1", "Uno", "Dos")
        q.ResponderValor(1, 0, Nothing)
        q.Responder("5")

        Dim radio = Plano(html.GetListRadio(q.F, q.S, q.P, "P1", False, HtmlGenEnum.SoloLectura, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
        Dim multiple = Plano(html.GetOpcionesMultiples(q.F, q.S, q.P, "P1", False, HtmlGenEnum.SoloLectura, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
        Dim genero = Plano(html.GetGenero(q.F, q.S, q.P, "P1", False, HtmlGenEnum.SoloLectura, 1, script, conRespuesta, "01"))

        ' SoloLectura replaces each option's handler with "return false;" and keeps the saved
        ' check.
        Assert.Contains("value=""1"" onClick=""return false;"" checked=""checked"" />", radio)
        ' Each option's label is followed by a small subscript showing its IdValor.
        Assert.Contains("&nbsp;Dos&nbsp;<sub style=""font-size:9px"">2</sub>&nbsp;", radio)
        Assert.Contains("value=""1"" onClick=""return false;"" checked=""checked"" />", multiple)
        Assert.Equal(2, Cuenta(genero, "onClick=""return false;"""))
        Assert.Contains("value=""1"" onClick=""return false;"" checked=""checked"" />", genero)
        ' The district select is disabled, and the number, comment and text fields become
        ' read-only.
        Assert.Contains("disabled=""disabled""", html.GetDistritosLima(q.F, q.S, q.P, "P1", False, HtmlGenEnum.SoloLectura, 1, conRespuesta, 0, False))
        Assert.Contains("value=""5"" readonly=""readonly""", html.GetNumerico(q.F, q.S, q.P, "P1", 6, 3, 0, False, HtmlGenEnum.SoloLectura, 1, conRespuesta, 0, 1))
        Assert.Contains("value=""5"" readonly=""readonly""", html.GetComentario(q.F, q.S, q.P, "P1", 30, 50, False, HtmlGenEnum.SoloLectura, 1, conRespuesta, 0, ""))
        Assert.Contains("readonly=""readonly"">5</textarea>", Plano(html.GetTextoLibre(q.F, q.S, q.P, "P1", 4, 200, False, HtmlGenEnum.SoloLectura, 1, conRespuesta, 0)))
        Dim d = NuevaPregunta("P2")
        d.Responder("01/02/1970")
        ' All three date selects are disabled.
        Assert.Equal(3, Cuenta(html.GetDateTime(d.F, d.S, d.P, "P2", False, HtmlGenEnum.SoloLectura, 1, 18, conRespuesta, 0), "<select[^>]*disabled=""disabled"""))
    End Sub

    <Fact>
    Public Sub PrintModeWritesEmptyBoxesAndTheComboAsRadios()
        ' Sets up combo 11 with two entries, and an option question answered "1".
        Ejecutar("INSERT INTO Parametro VALUES (11, '01', '1', 'Bueno'), (11, '01', '2', 'Malo') ON CONFLICT DO NOTHING")
        Dim q = NuevaPregunta("P1", "Uno")
        q.Responder("1")

        Dim combo = Plano(html.GetCombo(q.F, q.S, q.P, "P1", True, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 0, 11, "01"))
        Dim distrito = html.GetDistritosLima(q.F, q.S, q.P, "P1", True, HtmlGenEnum.EdicionEnable, 1, conRespuesta, 0, False)
        Dim ubigeo = Plano(html.GetUbigeo(q.F, q.S, q.P, "P1", True, HtmlGenEnum.EdicionEnable, 1, conRespuesta, "", ""))
        Dim fecha = html.GetDateTime(q.F, q.S, q.P, "P1", True, HtmlGenEnum.EdicionEnable, 1, 18, conRespuesta, 0)
        Dim radio = html.GetListRadio(q.F, q.S, q.P, "P1", True, HtmlGenEnum.EdicionEnable, 1, script, conRespuesta, "01", OptionMode.Vertical, 0)

        ' Print turns the combo into bare radios, one per entry, with no name and no check.
        Assert.Equal("<input type=""radio"" /><label>&nbsp;Bueno&nbsp;</label><input type=""radio"" /><label>&nbsp;Malo&nbsp;</label>", combo)
        ' The district becomes a single 20-character box.
        Assert.Equal("<input class=""textboxEntryPrint"" type=""text"" size=""20"" maxlength=""20"" />", distrito)
        ' GetUbigeo writes three boxes, one of them labelled Provincia.
        Assert.Equal(3, Cuenta(ubigeo, "<input class=""textboxEntryPrint"" type=""text"""))
        Assert.Contains("<label>Provincia:</label>", ubigeo)
        ' The date is a 2-character day box, a month box and a 4-character year box, separated by
        ' " / ".
        Assert.Matches("^<input class=""textboxEntryPrint"" type=""text"" size=""2"" maxlength=""2"" /> / <input [^>]*/> / <input [^>]*size=""4""[^>]*/>$", fecha)
        Assert.Contains("class=""body_textPrint""", radio)
        ' conRespuesta stays False in print mode although an answer is saved.
        Assert.False(conRespuesta)
    End Sub

    <Fact>
    Public Sub TheSavedOptionsScriptIsReplayedOnThePage()
        Dim q = NuevaPregunta("P1", "Uno", "Dos")
        ' Option 1 of P1 has a script and option 2 a NULL one. P3's single option has a script of
        ' three calls.
        Ejecutar("INSERT INTO OpcionPreguntaOculta VALUES (@p0, @p1, @p2, 1, 'ocultar(P2, false)'), (@p0, @p1, @p2, 2, NULL)", q.IdFormato, q.IdSeccion, q.IdPregunta)
        q.ResponderValor(1, 0, Nothing)
        Dim scriptMultiple As String = ""
        Dim m = NuevaPregunta("P3", "Uno")
        Ejecutar("INSERT INTO OpcionPreguntaOculta VALUES (@p0, @p1, @p2, 1, 'marcar(this.checked);Mostrar(P4, false);avisar()')", m.IdFormato, m.IdSeccion, m.IdPregunta)
        m.ResponderValor(1, 0, Nothing)

        Dim radio = html.GetListRadio(q.F, q.S, q.P, "P1", False, HtmlGenEnum.EdicionEnable, 1, script, conRespuesta, "01", OptionMode.Vertical, 0)
        Dim multiple = html.GetOpcionesMultiples(m.F, m.S, m.P, "P3", False, HtmlGenEnum.EdicionEnable, 1, scriptMultiple, conRespuesta, "01", OptionMode.Vertical, 0)

        ' The saved option's handler becomes its script with ";" appended. Option 2, with no
        ' script, keeps the default handler.
        Assert.Contains("onClick=""ocultar(P2, false);"" checked=""checked""", radio)
        Assert.Contains("onClick=""radiobuttonactiva_txt(P1, 2);""", radio)
        ' The replay wraps the saved option's script in one script tag, lowercased: "ocultar(P2,
        ' false)" becomes "ocultar(p2, false);".
        Assert.Equal("<script language='javascript' type='text/javascript'>ocultar(p2, false);</script>", script)
        ' For the checkbox, "this.checked" becomes true and "Mostrar(P4" becomes "mostrar(p4". The
        ' expected text ends after that call, without "avisar()".
        Assert.Equal("<script language='javascript' type='text/javascript'>marcar(true);mostrar(p4, false);</script>", scriptMultiple)
    End Sub

    <Fact>
    Public Sub GetComentarioPrefersTheSavedAnswerAndEdicionDisableDisablesIt()
        Dim q = NuevaPregunta("P1")
        q.Responder("algo")

        ' This uses EdicionDisable with a saved "algo" and the default "Ninguno". The saved value
        ' wins, the box is disabled and no onFocus is written.
        Dim r = html.GetComentario(q.F, q.S, q.P, "P1", 30, 50, False, HtmlGenEnum.EdicionDisable, 1, conRespuesta, 1, "Ninguno")

        Assert.Contains("value=""algo"" disabled=""disabled""", r)
        Assert.DoesNotContain("onFocus", r)
        Assert.Contains("id=""tdP1_txt""", r)
    End Sub

    <Fact>
    Public Sub SeveralAttachedFieldsGetASpacerAndAQuestionWithoutOptionsNothing()
        Dim q = NuevaPregunta("P1", "Uno")
        ' Two fields, a text box and a number box, are attached to option 1.
        q.Control(1, 1, "02")
        q.Control(1, 2, "05")
        Dim vacia = NuevaPregunta("P2")

        ' A spacer span precedes the fields, and GetListRadioV2 puts a line break before it.
        Assert.Contains("&nbsp;</label><span style='margin-left:23px'></span><input", html.GetListRadio(q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
        Assert.Contains("&nbsp;</label><br /><span style='margin-left:23px'></span><input", html.GetListRadioV2(Preguntas(q), q.F, q.S, q.P, "P1", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
        ' A question without options renders the empty string in both methods.
        Assert.Equal("", html.GetListRadio(vacia.F, vacia.S, vacia.P, "P2", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
        Assert.Equal("", html.GetOpcionesMultiplesV2(Preguntas(vacia), vacia.F, vacia.S, vacia.P, "P2", False, HtmlGenEnum.Registro, 1, script, conRespuesta, "01", OptionMode.Vertical, 0))
    End Sub

End Class
