''' <summary>
''' The fields attached to an option, through GetAccionRespuesta as HtmlObjects calls it. The
''' field is named "N_3" and has the id "tdP1_t2_3" (question P1, option 2, control 3).
''' </summary>
Public Class HtmlGenOpcionesTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own generator and page.
    ''' </summary>
    Private gen As New HtmlGenOpciones
    Private pagina As Page

    Public Sub New()
        ' Installs a fresh HttpContext.Current whose handler is this page. The code 19 test checks
        ' this page for a registered startup script.
        pagina = Datos.Pagina()
    End Sub

    ''' <summary>
    ''' Every call renders option "2" of question "P1" with control 3 and prefix "N". That is why
    ''' the asserts expect the name "N_3" and ids such as "tdP1_t2_3". The 40 shows up as maxlength
    ''' and in limitText, and the 2 as extractNumber's second argument. The defaults give
    ''' EdicionEnable, no print and a match.
    ''' </summary>
    Private Function Accion(ByVal IdAccion As String, ByVal comentario As String, Optional ByVal tipo As HtmlGenEnum = HtmlGenEnum.EdicionEnable, Optional ByVal print As Boolean = False, _
                            Optional ByVal Label As String = "", Optional ByVal IdCombo As Integer = 0, Optional ByVal script As String = "", Optional ByVal match As Boolean = True) As String
        Return Plano(gen.GetAccionRespuesta(IdAccion, IdCombo, "N", "P1", "2", 3, comentario, 40, 2, print, tipo, script, "Elija", "01", Label, match, 1))
    End Function

    <Fact>
    Public Sub Code02IsAMandatoryTextBoxAfterItsLabel()
        ' Assert.Equal pins the whole markup. The label comes first, its id using "sl" where the
        ' box uses "t", then a space, then the mandatory box holding the saved comment.
        Assert.Equal("<label id=""tdP1_sl2_3"">Detalle</label> <input Mandatory=""true"" type=""text"" name=""N_3"" class=""textboxEntryDisabled"" id=""tdP1_t2_3"" size=""20"" maxlength=""40"" value=""hola"" />", _
                     Accion("02", "hola", Label:="Detalle"))
    End Sub

    <Fact>
    Public Sub Codes04And16AreDatePickersWhoseYearsStartAt18YearsAgoOrThisYear()
        ' Code 04 offers years from 18 years back, and code 16 from the current year. "05/11/1990"
        ' is split into day 05, month 11 and year 1990, each preselected. An empty comment shows
        ' "dd/mm/aaaa" and selects nothing.
        Dim conAños = Accion("04", "05/11/1990")
        Dim sinAños = Accion("16", "")

        Assert.Contains("name=""N_3"" size=""10"" maxlength=""10"" id=""tdP1_t2_3"" readonly=""readonly"" value=""05/11/1990""", conAños)
        Assert.Contains("<option value=""aaaa"">aaaa</option><option value=""" & (Date.Now.Year - 18) & """>", conAños)
        Assert.Contains("<option value=""1990"" selected=""selected"">", conAños)
        Assert.Contains("<option value=""11"" selected=""selected"">", conAños)
        Assert.Contains("<option value=""05"" selected=""selected"">", conAños)
        ' copyDay receives the textbox id, with its quotes HTML-encoded as &#39;.
        Assert.Contains("onchange=""copyDay(this, &#39;tdP1_t2_3&#39;)""", conAños)
        Assert.Contains("value=""dd/mm/aaaa""", sinAños)
        Assert.Contains("<option value=""aaaa"">aaaa</option><option value=""" & Date.Now.Year & """>", sinAños)
        Assert.DoesNotContain("selected=", sinAños)
    End Sub

    <Fact>
    Public Sub Codes05And21AreNumbersThatDifferInAllowZero()
        ' Both codes write the same number box. Only parse's second argument tells them apart: 1
        ' for code 05 and 0 for code 21.
        Assert.Contains("onblur=""extractNumber(this,2,false);parse(this,1);"" value=""12""", Accion("05", "12"))
        Assert.Contains("onblur=""extractNumber(this,2,false);parse(this,0);"" value=""12""", Accion("21", "12"))
    End Sub

    <Fact>
    Public Sub Code07IsATimeBoxOfFiveCharacters()
        ' The time box adds "_h" to the usual id.
        Assert.Contains("id=""tdP1_t2_h_3"" size=""7"" maxlength=""5"" value=""10:30""", Accion("07", "10:30"))
    End Sub

    <Fact>
    Public Sub Code08ListsTheYearsSince1960()
        ' The list starts with an empty "------" entry, then runs from 1960 to the current year.
        Dim r = Accion("08", "1975")
        Assert.Contains("<option value="""">------</option><option value=""1960"">", r)
        Assert.Contains("<option value=""1975"" selected=""selected"">1975</option>", r)
        Assert.Contains("<option value=""" & Date.Now.Year & """>" & Date.Now.Year & "</option></select>", r)
    End Sub

    <Fact>
    Public Sub Code13IsATextareaPostedUnderItsOwnName()
        ' The textarea is posted under the name, option and "Comentario" joined by underscores.
        ' Its text is HTML-encoded, so "1 < 2" comes out as "1 &lt; 2".
        Assert.Contains("name=""N_3_2_Comentario"" id=""tdP1_t2_3"" rows=""3"" onKeyUp=""limitText(this, &#39;40&#39;);""", Accion("13", "x"))
        Assert.Contains(">1 &lt; 2</textarea>", Accion("13", "1 < 2"))
    End Sub

    <Fact>
    Public Sub Code17ListsTheEntriesOfItsCombo()
        ' ON CONFLICT DO NOTHING lets tests that share combo 20 insert it again. The '02' row must
        ' not show up under language "01".
        Ejecutar("INSERT INTO Parametro VALUES (20, '01', 'A', 'Alta'), (20, '01', 'B', 'Baja'), (20, '02', 'A', 'High') ON CONFLICT DO NOTHING")

        Dim r = Accion("17", "B", IdCombo:=20, script:="cambio(this)")

        Assert.Contains("id=""tdP1_t2_3"" name=""N_3"" onchange=""cambio(this)""><option value="""">Elija</option><option value=""A"">Alta</option><option value=""B"" selected=""selected"">Baja</option></select>", r)
    End Sub

    <Fact>
    Public Sub Code18IsAButtonThatRunsItsScript()
        ' The script gets ";return false;" appended, so the submit button runs it without posting
        ' the form. Its name is "btn_" followed by question, option and control.
        Assert.Equal("<input id=""tdP1_t2_3"" name=""btn_P1_2_3"" class=""selectEntryDisabled"" onclick=""abrir();return false;"" type=""submit"" value=""Ver"" />", _
                     Accion("18", "", script:="abrir()", Label:="Ver"))
    End Sub

    <Fact>
    Public Sub Code19RegistersItsAutocompleteScriptOnThePage()
        ' The label precedes a box 70 wide, and the autocomplete script is registered under the
        ' field's id as its key.
        Dim r = Accion("19", "Cefalea", Label:="Evento")

        Assert.StartsWith("Evento <input ", r)
        Assert.Contains("size=""70"" maxlength=""40"" value=""Cefalea""", r)
        Assert.True(pagina.ClientScript.IsStartupScriptRegistered(GetType(HtmlGenOpciones), "tdP1_t2_3"))
    End Sub

    <Fact>
    Public Sub Codes20And22ListTheDistrictsOfLimaProvinceOrDepartment()
        ' Code 20 lists Lima province only, so Huaral is absent. Code 22 lists the whole
        ' department, so Huaral is present but Callao's Bellavista is not.
        Ubigeos()

        Dim provincia = Accion("20", "001150101")
        Dim departamento = Accion("22", "")

        Assert.Contains("<option value="""">Elija</option>", provincia)
        Assert.Contains("<option value=""001150101"" selected=""selected"">Lima</option>", provincia)
        Assert.DoesNotContain("Huaral", provincia)
        Assert.Contains("<option value=""001150601"">Huaral</option>", departamento)
        Assert.DoesNotContain("Bellavista", departamento)
    End Sub

    <Fact>
    Public Sub Code01AndUnknownCodesRenderNothing()
        ' For these codes neither the label nor the comment is written.
        Assert.Equal("", Accion("01", "x", Label:="Etiqueta"))
        Assert.Equal("", Accion("99", "x", Label:="Etiqueta"))
    End Sub

    ' The rules that the fields rest on.

    <Fact>
    Public Sub TheModesDisableLockOrEnableTheField()
        ' SoloLectura disables the field and SoloEscritura makes it read-only. LecturaEscritura
        ' disables an empty field but leaves a filled one editable, with the "textboxEntry" class.
        Assert.Contains("<input disabled=""disabled"" Mandatory=""true""", Accion("02", "x", HtmlGenEnum.SoloLectura))
        Assert.Contains("<input readonly=""readonly"" Mandatory=""true""", Accion("02", "x", HtmlGenEnum.SoloEscritura))
        Assert.Contains("<input disabled=""disabled"" Mandatory=""true""", Accion("02", "", HtmlGenEnum.LecturaEscritura))
        Dim editable = Accion("02", "x", HtmlGenEnum.LecturaEscritura)
        Assert.Contains("class=""textboxEntry""", editable)
        Assert.DoesNotContain("disabled", editable)
        Assert.Contains("<input Mandatory=""true"" class=""selectEntry""", Accion("05", "3", HtmlGenEnum.LecturaEscritura))
        Assert.Contains("<textarea Mandatory=""true"" class=""textoLibre""", Accion("13", "x", HtmlGenEnum.LecturaEscritura))
    End Sub

    <Fact>
    Public Sub SelectsAreDisabledWhenNothingIsSavedOrInSoloLectura()
        ' Outside SoloLecturaCombo, a select is disabled when its comment is empty or the mode is
        ' SoloLectura. For the date, all three of the day, month and year selects are disabled.
        Assert.Contains("name=""N_3"" disabled=""disabled""><option", Accion("17", "", IdCombo:=20))
        Assert.Contains("name=""N_3"" disabled=""disabled""><option", Accion("08", ""))
        Assert.Contains("name=""N_3"" disabled=""disabled""><option", Accion("08", "1999", HtmlGenEnum.SoloLectura))
        Assert.DoesNotContain("disabled", Accion("08", "1999", HtmlGenEnum.SoloLecturaCombo))
        Assert.Equal(3, Cuenta(Accion("04", "01/01/2000", HtmlGenEnum.SoloLectura), "<select[^>]*disabled=""disabled"""))
    End Sub

    <Fact>
    Public Sub PrintModeWritesEmptyBoxesAndNoButton()
        ' Print keeps code 02's value. The date becomes three bare boxes, and the year, combo and
        ' district become boxes with no value. Code 18 writes nothing.
        Assert.Contains("class=""textboxEntryPrint"" id=""tdP1_t2_3"" size=""20"" maxlength=""40"" value=""x""", Accion("02", "x", print:=True))
        Assert.Equal(3, Cuenta(Accion("04", "01/01/2000", print:=True), "<input class=""textboxEntryPrint"" type=""text"" size=""\d"" maxlength=""\d"" />"))
        Assert.Equal("<input class=""textboxEntryPrint"" type=""text"" name=""N_3"" id=""tdP1_t2_3"" size=""5"" maxlength=""4"" />", Accion("08", "1999", print:=True))
        Assert.Equal("<input class=""textboxEntryPrint"" type=""text"" name=""N_3"" id=""tdP1_t2_3"" size=""50"" maxlength=""50"" readonly=""readonly"" />", Accion("17", "A", print:=True, IdCombo:=20))
        Assert.Equal("<input class=""textboxEntryPrint"" type=""text"" name=""N_3"" id=""tdP1_t2_3"" size=""50"" maxlength=""50"" readonly=""readonly"" />", Accion("20", "A", print:=True))
        Assert.Equal("", Accion("18", "", print:=True, script:="abrir()", Label:="Ver"))
    End Sub

    <Fact>
    Public Sub UnderLecturaEscrituraTheButtonFollowsMatch()
        ' Under LecturaEscritura, a false match disables the button. A true one gives class
        ' "button" with no onclick, so the script is not attached.
        Assert.Contains("disabled=""disabled""", Accion("18", "", HtmlGenEnum.LecturaEscritura, Label:="Ver", match:=False))
        Dim activo = Accion("18", "", HtmlGenEnum.LecturaEscritura, Label:="Ver")
        Assert.Contains("class=""button""", activo)
        Assert.DoesNotContain("disabled", activo)
        Assert.DoesNotContain("onclick", activo)
    End Sub

End Class
