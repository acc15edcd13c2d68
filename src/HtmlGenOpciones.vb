' Turns field metadata into HTML form-control markup, returning each control as a string rather
' than adding it to a control tree. GetAccionRespuesta reads a two-character action code and calls
' one builder, passing it fixed sizes and flags for that code. Each builder writes through an
' HtmlTextWriter over a new StringWriter and sets the tag's attributes from an access mode, a
' Mandatory flag and ids shaped like "td{nemotecnico}_t{value}_{diferenciador}". It can put a
' label before the control. The combo builders read their options as DataTables from the shared
' business object. The MedDRA builder also registers a startup script on the page handling the
' current request, so it can only be called during a Page request.
Imports System.Web
Imports System.Web.UI
Imports System.Text
Imports System.IO
Imports System.Web.UI.WebControls
Imports ClassBusiness

''' <summary>
''' Every builder starts its own StringWriter, so markup never carries over between calls; the only
''' state kept between calls is the business object below.
''' </summary>
Public Class HtmlGenOpciones

    ''' <summary>
    ''' Made once for each instance and used only by GetCombo and GetComboDistritoLima to load
    ''' option rows. It is never read in print mode.
    ''' </summary>
    Private objRespuesta As New BusinessLayer.CBRespuesta

#Region " Principal "

    ''' <summary>
    ''' Picks a builder from IdAccion and fixes its size arguments. Most builders get strNombre
    ''' joined to IdControl as the form name and strValor as the value part of the element id;
    ''' strComentario is the current answer. With strNombre "P" and IdControl 4, the name passed on
    ''' is "P_4".
    ''' </summary>
    Public Function GetAccionRespuesta(ByVal IdAccion As String, ByVal IdCombo As Integer, ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal strValor As String, ByVal IdControl As Integer, ByVal strComentario As String, ByVal intLong As Integer, ByVal intDecs As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal ScriptCombo As String, ByVal TextoCombo As String, ByVal IdIdioma As String, ByVal Label As String, ByVal match As Boolean, ByVal obligatorio As Integer) As String
        Dim strTexto As String = ""

        ' The codes are compared as exact strings, so "1" or " 01" reaches Case Else and returns
        ' nothing.
        Select Case IdAccion
            ' Code 01 adds no markup, the same as an unknown code.
            Case "01" '// ETIQUETA
                strTexto &= ""

            Case "02" '// COMENTARIO
                ' Single-line text box, 20 characters wide, with intLong as its maximum length.
                strTexto &= GetComentario(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, 20, intLong, print, tipo, Label, obligatorio)

            Case "04" '// FECHA
                ' 18 is passed as RestarAños, so the year list of this date picker ends 18 years
                ' before the current year. Code 16 passes 0 instead.
                strTexto &= GetDateTime(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, print, tipo, 18, Label, obligatorio)

            Case "05" '// NUMERICO
                ' allowZero 1 goes into the client-side parse call. Code 21 is the same control
                ' but passes 0.
                strTexto &= GetNumerico(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, 6, intLong, intDecs, print, tipo, Label, obligatorio, 1)

            Case "07" '// Hora
                ' Fixed width 7 and maximum length 5. The incoming intLong and intDecs are not
                ' passed on.
                strTexto &= GetHora(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, 7, 5, 0, print, tipo, Label, obligatorio)

            Case "08" '// AÑO
                ' The year combo sets its own width and length, so it gets no size arguments.
                strTexto &= GetComboAño(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, print, tipo, Label, obligatorio)
            Case "13" '// TextoLibre
                ' Free text is a 3-row textarea whose client-side length limit is intLong.
                strTexto &= GetTextoLibre(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, 3, intLong, print, tipo, Label, obligatorio)

            Case "16" '//FECHA SIN AÑO
                ' RestarAños 0 makes the year list start at the current year instead of a
                ' year some years before it.
                strTexto &= GetDateTime(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, print, tipo, 0, Label, obligatorio)

            Case "17" '// COMBO
                ' Only this case uses IdCombo, which selects the parameter list, and IdIdioma,
                ' which selects the language of the option text.
                strTexto &= GetCombo(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, IdCombo, print, tipo, ScriptCombo, TextoCombo, IdIdioma, Label, obligatorio)

            Case "18" '//BOTON
                ' The button gets IdNemotecnico and strValor only for its id and name. strNombre
                ' and strComentario are not passed. Its caption comes from Label, and match
                ' decides whether it is enabled in read-write mode.
                strTexto &= GetButton(IdNemotecnico, strValor, IdControl, print, tipo, ScriptCombo, Label, match)

            Case "19" '//COMENTARIO MEDRA
                ' The MedDRA box is 70 characters wide and also gets autocomplete wiring on the
                ' page.
                strTexto &= GetComentarioMedDRA(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, 70, intLong, print, tipo, Label, obligatorio)
            Case "20" ' DISTRITO LIMA
                ' False keeps Callao, so the district list comes from the coded query rather than
                ' the Lima-only one.
                strTexto &= GetComboDistritoLima(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, print, tipo, ScriptCombo, TextoCombo, IdIdioma, Label, obligatorio, False)
            Case "21" 'NUMERICO DECIMALES
                ' Same as code 05 except that allowZero is 0.
                strTexto &= GetNumerico(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, 6, intLong, intDecs, print, tipo, Label, obligatorio, 0)
            Case "22" 'DISTRITO LIMA SIN CALLAO
                ' True switches the district query to the list that excludes Callao.
                strTexto &= GetComboDistritoLima(strNombre & "_" & IdControl, IdNemotecnico, strValor, strComentario, IdControl, print, tipo, ScriptCombo, TextoCombo, IdIdioma, Label, obligatorio, True)
            Case Else
                strTexto &= ""
        End Select

        ' An empty string comes back for code 01 and for any code not listed.
        Return strTexto

    End Function

#End Region


#Region " Tipo de Integracion COMENTARIO"
    ''' <summary>
    ''' Renders one text input for a comment answer. Diferenciador keeps ids unique when the same
    ''' nemotecnico and value appear more than once, and the optional label gets a matching "_sl"
    ''' id.
    ''' </summary>
    Public Function GetComentario(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
    ByVal Diferenciador As Integer, ByVal Tamaño As Integer, ByVal LongitudMaxima As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Label As String, ByVal obligatorio As Integer) As String


        Dim strTexto As String
        Dim strTipo As String = "text"

        Dim strLabelCSS As String
        ' Print mode only changes the CSS class here. The access-mode rules below still apply to
        ' the input.
        If print Then
            strLabelCSS = "textboxEntryPrint"
        Else
            strLabelCSS = "textboxEntryDisabled"

        End If
        Dim w As New StringWriter()
        Dim tw As New HtmlTextWriter(w)

        Dim strNameText As String = strNombre
        ' Access mode rules: both read-only modes disable the input, and write-only makes it
        ' readonly. Read-write disables it when there is no current answer and otherwise switches
        ' to the editable class. Any other mode adds neither attribute.
        Select Case tipo
            Case HtmlGenEnum.SoloLectura, HtmlGenEnum.SoloLecturaCombo
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            Case HtmlGenEnum.LecturaEscritura
                ' Browsers do not post disabled inputs, so in read-write mode an empty answer
                ' sends nothing back for this field until client code enables it.
                If strComentario = "" Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                Else
                    strLabelCSS = "textboxEntry"
                End If
            Case HtmlGenEnum.SoloEscritura
                tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
        End Select

        ' Only the value 1 gives "true". Any other number, including 0 or 2, gives "false".
        If obligatorio = 1 Then
            tw.AddAttribute("Mandatory", "true")
        Else
            tw.AddAttribute("Mandatory", "false")
        End If

        ' AddAttribute only queues attributes. They all go into the next RenderBeginTag, so every
        ' attribute must be added before the input tag is opened.
        tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
        tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameText)
        tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
        ' With IdNemotecnico "AB", IdValor "3" and Diferenciador 2 the id is "tdAB_t3_2". The
        ' label id for the same field is "tdAB_sl3_2".
        tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
        tw.AddAttribute(HtmlTextWriterAttribute.Size, Tamaño.ToString)
        tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, LongitudMaxima.ToString)
        tw.AddAttribute(HtmlTextWriterAttribute.Value, strComentario)

        tw.RenderBeginTag(HtmlTextWriterTag.Input)
        tw.RenderEndTag()

        strTexto = w.ToString

        ' The label goes before the rendered input, separated by one space. When Label is empty,
        ' only the input is returned.
        If Label <> "" Then
            strTexto = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strTexto
        End If

        Return strTexto

    End Function

#End Region


#Region " Tipo de Integracion NUMERICO"
    ''' <summary>
    ''' Renders a numeric text input whose filtering is done by client-side script handlers.
    ''' Decimales and allowZero are written into those handler calls unchanged.
    ''' </summary>
    Public Function GetNumerico(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
ByVal Diferenciador As Integer, ByVal Tamaño As Integer, ByVal LongitudMaxima As Integer, ByVal Decimales As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Label As String, ByVal obligatorio As Integer, ByVal allowZero As Integer) As String

        Dim strTexto As String
        Dim strTipo As String = "text"
        Dim strOnKeyPress As String
        Dim strOnKeyUp As String
        Dim strOnBlur As String
        Dim strLabelCSS As String

        If print Then
            strLabelCSS = "textboxEntryPrint"
        Else
            ' Unlike the other text boxes, this one uses the selectEntry classes for its disabled
            ' and editable looks.
            strLabelCSS = "selectEntryDisabled"
        End If

        Dim w As New StringWriter()
        Dim tw As New HtmlTextWriter(w)

        Dim strNameText As String = strNombre

        ' Keypresses are checked by blockNonNumbers. With Decimales 2 and allowZero 1, onblur
        ' becomes "extractNumber(this,2,false);parse(this,1);".
        strOnKeyPress = "return blockNonNumbers(this, event, true, false);"
        strOnKeyUp = "extractNumber(this," & Decimales & ",false);"
        strOnBlur = "extractNumber(this," & Decimales & ",false);parse(this," & allowZero & ");"

        ' Same access-mode rules as the comment box: read-write with an empty value is disabled.
        Select Case tipo
            Case HtmlGenEnum.SoloLectura, HtmlGenEnum.SoloLecturaCombo
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")

            Case HtmlGenEnum.LecturaEscritura
                If strComentario = "" Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                Else
                    strLabelCSS = "selectEntry"
                End If
            Case HtmlGenEnum.SoloEscritura
                tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
        End Select

        If obligatorio = 1 Then
            tw.AddAttribute("Mandatory", "true")
        Else
            tw.AddAttribute("Mandatory", "false")
        End If

        tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
        tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
        tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameText)
        tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
        tw.AddAttribute(HtmlTextWriterAttribute.Size, Tamaño.ToString)
        tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, LongitudMaxima.ToString)

        tw.AddAttribute("onkeypress", strOnKeyPress)
        tw.AddAttribute("onkeyup", strOnKeyUp)
        tw.AddAttribute("onblur", strOnBlur)

        ' The current answer is put in as the value, so in read-write mode a non-empty answer both
        ' fills and enables the box.
        tw.AddAttribute(HtmlTextWriterAttribute.Value, strComentario)

        tw.RenderBeginTag(HtmlTextWriterTag.Input)
        tw.RenderEndTag()

        strTexto = w.ToString
        If Label <> "" Then
            strTexto = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strTexto
        End If

        Return strTexto

    End Function

#End Region




#Region " Tipo de Integracion Comentario LIBRE"
    ''' <summary>
    ''' Renders a multi-line textarea for free text. Its length limit is set only by client script,
    ''' because no maxlength attribute is written.
    ''' </summary>
    Public Function GetTextoLibre(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
    ByVal Diferenciador As Integer, ByVal NumFilas As Integer, ByVal LongitudMaxima As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Label As String, ByVal obligatorio As Integer) As String

        Dim strEntry_OnKeyUp As String
        Dim strEntry_OnKeyDown As String
        Dim sw As StringWriter
        Dim strTextoLibreView As String
        Dim strNameTexto_Area As String
        Dim strTexto As String

        If print Then
            strTextoLibreView = "textoLibrePrint"
        Else
            strTextoLibreView = "textoLibreDisabled"

        End If

        sw = New StringWriter()
        Dim tw As New HtmlTextWriter(sw)
        ' The name is not just strNombre as in the other builders. strNombre "P_4" with IdValor
        ' "X" gives "P_4_X_Comentario".
        strNameTexto_Area = strNombre & "_" & IdValor & "_Comentario"
        ' The limit goes to limitText as a quoted string, for example "limitText(this, '500');"
        ' for a limit of 500, on both key down and key up.
        strEntry_OnKeyDown = "limitText(this, '" & LongitudMaxima.ToString & "');"
        strEntry_OnKeyUp = "limitText(this, '" & LongitudMaxima.ToString & "');"


        ' Same access-mode rules as the text inputs, applied to the textarea.
        Select Case tipo
            Case HtmlGenEnum.SoloLectura, HtmlGenEnum.SoloLecturaCombo

                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")

            Case HtmlGenEnum.LecturaEscritura
                If strComentario = "" Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                Else
                    strTextoLibreView = "textoLibre"
                End If
            Case HtmlGenEnum.SoloEscritura
                tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
        End Select

        If obligatorio = 1 Then
            tw.AddAttribute("Mandatory", "true")
        Else
            tw.AddAttribute("Mandatory", "false")
        End If


        tw.AddAttribute(HtmlTextWriterAttribute.Class, strTextoLibreView)
        tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameTexto_Area)
        tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)

        ' Only the row count is set. No columns attribute is written.
        tw.AddAttribute(HtmlTextWriterAttribute.Rows, NumFilas.ToString)
        tw.AddAttribute("onKeyUp", strEntry_OnKeyUp)
        tw.AddAttribute("onKeyDown", strEntry_OnKeyDown)

        tw.RenderBeginTag(HtmlTextWriterTag.Textarea)
        ' The answer becomes the textarea body, not a value attribute, and WriteEncodedText
        ' HTML-encodes it.
        tw.WriteEncodedText(strComentario)

        tw.RenderEndTag()

        strTexto = sw.ToString

        If Label <> "" Then
            strTexto = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strTexto
        End If

        Return strTexto

    End Function

#End Region

#Region " Tipo de Integracion DATETIME"
    ''' <summary>
    ''' Renders a date as three dropdowns for year, month and day that feed a hidden text input
    ''' holding "dd/mm/yyyy". The dropdowns call copyYear, copyMonth and copyDay with the hidden
    ''' input's id. Those functions are expected to write the parts back into it.
    ''' </summary>
    Public Function GetDateTime(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
ByVal Diferenciador As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal RestarAños As Integer, ByVal Label As String, ByVal obligatorio As Integer) As String
        Dim strTipo As String = "text"
        Dim strLabelCSS As String
        Dim strTextBoxCSS As String
        Dim strSelectCSS As String
        Dim strTamaño As String = "10"
        Dim strLongitudMaxima As String = "10"
        Dim strNameText As String
        Dim index As Integer
        Dim ItValue As String
        Dim iniAño As Integer
        Dim singleMes As String
        Dim copyDay As String
        Dim copyMonth As String
        Dim copyYear As String

        Dim List_fecha() As String
        Dim strVal As String

        Dim sw As New StringWriter()
        Dim tw As New HtmlTextWriter(sw)

        ' Print mode gives three empty text boxes of width 2, 2 and 4 separated by " / ". They
        ' have no name, id or value, and the access mode is ignored.
        If print Then
            strLabelCSS = "textboxEntryPrint"
            tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            tw.AddAttribute(HtmlTextWriterAttribute.Size, "2")
            tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, "2")

            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()

            tw.Write(" / ")
            tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            tw.AddAttribute(HtmlTextWriterAttribute.Size, "2")
            tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, "2")

            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()

            tw.Write(" / ")
            tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            tw.AddAttribute(HtmlTextWriterAttribute.Size, "4")
            tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, "4")

            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()
        Else
            ' The selects always use the disabled-look class. Whether they are enabled depends
            ' only on the disabled attribute below.
            strTextBoxCSS = "textboxEntry"
            strSelectCSS = "selectEntryDisabled"

            strNameText = strNombre

            tw.AddAttribute(HtmlTextWriterAttribute.Class, strTextBoxCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameText)
            tw.AddAttribute(HtmlTextWriterAttribute.Size, strTamaño)
            tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, strLongitudMaxima)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")

            ' With no answer, the hidden value is the placeholder "dd/mm/aaaa" rather than empty.
            If strComentario = "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Value, "dd/mm/aaaa")
            Else
                tw.AddAttribute(HtmlTextWriterAttribute.Value, strComentario)
            End If

            ' The hidden input stays readonly and unseen. The three selects are the visible
            ' editor, and this input carries the combined date under strNombre.
            tw.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()

            ' "07/03/1985" splits into "07", "03" and "1985". Index 0 is the day, 1 the month and
            ' 2 the year, matching the three selects below.
            List_fecha = strComentario.Split("/")
            'ENCONTRAR AÑO
            copyYear = "copyYear(this, 'td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString & "')"

            ' The year select's attributes are queued only after the hidden input has been closed,
            ' so none of them end up on the input.
            tw.AddAttribute(HtmlTextWriterAttribute.Class, strSelectCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "year_" & IdNemotecnico & "_" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, "year_" & IdNemotecnico & "_" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Onchange, copyYear)

            ' Only SoloLectura disables the selects here. SoloLecturaCombo and SoloEscritura leave
            ' them enabled unless the answer is empty.
            If tipo = HtmlGenEnum.SoloLectura Or strComentario = "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If

            ' The Mandatory flag goes only on the year select. The month and day selects carry
            ' none.
            If obligatorio = 1 Then
                tw.AddAttribute("Mandatory", "true")
            Else
                tw.AddAttribute("Mandatory", "false")
            End If

            tw.RenderBeginTag(HtmlTextWriterTag.Select)

            ' The leading "aaaa" option stands for no year chosen, and it is what the browser
            ' shows when nothing is selected.
            tw.AddAttribute(HtmlTextWriterAttribute.Value, "aaaa")
            tw.RenderBeginTag(HtmlTextWriterTag.Option)
            tw.InnerWriter.Write("aaaa")
            tw.RenderEndTag()

            ' With RestarAños 0 the list starts at the current year. Otherwise it starts
            ' RestarAños years before the current year: 18 gives the current year minus 18.
            If RestarAños = 0 Then
                iniAño = Date.Now().Year()
            Else
                iniAño = Date.Now().Year() - RestarAños
            End If

            ' Years run downward from the start year to 1930, newest first. If the start year were
            ' below 1930, the list would hold only the placeholder.
            For index = iniAño To 1930 Step -1
                tw.AddAttribute(HtmlTextWriterAttribute.Value, index.ToString)
                ' AndAlso stops List_fecha from being indexed when there is no answer. A non-empty
                ' answer with fewer than three "/" parts throws IndexOutOfRangeException here.
                If strComentario <> "" AndAlso index.ToString = List_fecha(2) Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                tw.RenderBeginTag(HtmlTextWriterTag.Option)
                tw.InnerWriter.Write(index.ToString)
                tw.RenderEndTag()
            Next
            tw.RenderEndTag()

            ' Writes a space between the year and month selects.
            tw.WriteEncodedText(" ")

            'ENCONTRAR MES
            copyMonth = "copyMonth(this, 'td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString & "')"

            tw.AddAttribute(HtmlTextWriterAttribute.Class, strSelectCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "month_" & IdNemotecnico & "_" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, "month_" & IdNemotecnico & "_" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Onchange, copyMonth)

            ' Same disabling rule as the year select.
            If tipo = HtmlGenEnum.SoloLectura Or strComentario = "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If

            tw.RenderBeginTag(HtmlTextWriterTag.Select)

            tw.AddAttribute(HtmlTextWriterAttribute.Value, "mm")
            tw.RenderBeginTag(HtmlTextWriterTag.Option)
            tw.InnerWriter.Write("mm")
            tw.RenderEndTag()

            ' Month values are padded to two digits, so 3 becomes "03" to match the form of the
            ' stored date.
            For index = 1 To 12
                If index < 10 Then
                    ItValue = "0" + index.ToString
                Else
                    ItValue = index.ToString
                End If

                Select Case ItValue
                    Case "01"
                        singleMes = "Enero"
                    Case "02"
                        singleMes = "Febrero"
                    Case "03"
                        singleMes = "Marzo"
                    Case "04"
                        singleMes = "Abril"
                    Case "05"
                        singleMes = "Mayo"
                    Case "06"
                        singleMes = "Junio"
                    Case "07"
                        singleMes = "Julio"
                    Case "08"
                        singleMes = "Agosto"
                    Case "09"
                        singleMes = "Setiembre"
                    Case "10"
                        singleMes = "Octubre"
                    Case "11"
                        singleMes = "Noviembre"
                    Case "12"
                        singleMes = "Diciembre"
                    Case Else
                        singleMes = ""
                End Select

                tw.AddAttribute(HtmlTextWriterAttribute.Value, ItValue)

                ' The match is an exact string compare, so a stored month of "3" selects nothing
                ' and the "mm" placeholder stays shown.
                If strComentario <> "" AndAlso ItValue = List_fecha(1) Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                tw.RenderBeginTag(HtmlTextWriterTag.Option)
                ' The option text is the two-digit number, not a month name.
                tw.InnerWriter.Write(ItValue)
                tw.RenderEndTag()
            Next
            tw.RenderEndTag()

            tw.WriteEncodedText(" ")

            'ENCONTRAR DIA
            copyDay = "copyDay(this, 'td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString & "')"

            tw.AddAttribute(HtmlTextWriterAttribute.Class, strSelectCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "day_" & IdNemotecnico & "_" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, "day_" & IdNemotecnico & "_" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Onchange, copyDay)

            If tipo = HtmlGenEnum.SoloLectura Or strComentario = "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If

            tw.RenderBeginTag(HtmlTextWriterTag.Select)

            tw.AddAttribute(HtmlTextWriterAttribute.Value, "dd")
            tw.RenderBeginTag(HtmlTextWriterTag.Option)
            tw.InnerWriter.Write("dd")
            tw.RenderEndTag()

            ' The day list is always 01 to 31, whatever month is chosen.
            For index = 1 To 31
                If index < 10 Then
                    ItValue = "0" + index.ToString
                Else
                    ItValue = index.ToString
                End If

                tw.AddAttribute(HtmlTextWriterAttribute.Value, ItValue)

                ' The stored day must also be zero-padded to be selected. "7/03/1985" leaves "dd"
                ' showing.
                If strComentario <> "" AndAlso ItValue = List_fecha(0) Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                tw.RenderBeginTag(HtmlTextWriterTag.Option)
                tw.InnerWriter.Write(ItValue)
                tw.RenderEndTag()
            Next
            tw.RenderEndTag()
        End If

        ' All three branches share the label step. In print mode the label id still uses the
        ' field's nemotecnico and value.
        strVal = sw.ToString
        If Label <> "" Then
            strVal = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strVal
        End If
        Return strVal
    End Function
#End Region

#Region "Tipo de Integracion Combo"
    ''' <summary>
    ''' Renders a parameter dropdown whose options come from the business layer for CodigoCombo in
    ''' the language IdIdioma. The option whose code equals strComentario is preselected.
    ''' </summary>
    Public Function GetCombo(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
    ByVal Diferenciador As Integer, ByVal CodigoCombo As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Script As String, _
    ByVal TextoCombo As String, ByVal IdIdioma As String, ByVal Label As String, ByVal obligatorio As Integer) As String

        Dim strTipo As String = "text"
        Dim dtCombo As DataTable
        Dim CSS As String
        Dim strTamaño As String = "50"
        Dim strLongitudMaxima As String = "50"
        Dim dtRow As DataRow
        Dim strVal As String

        Dim w As New StringWriter()
        Dim tw As New HtmlTextWriter(w)
        Dim NombreId As String = strNombre

        ' Print mode shows a readonly text box 50 characters wide and does not query the options.
        If print Then
            CSS = "textboxEntryPrint"
            tw.AddAttribute(HtmlTextWriterAttribute.Class, CSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, NombreId)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Size, strTamaño)
            tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, strLongitudMaxima)
            tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()
        Else
            CSS = "selectEntryDisabled"
            ' The query runs only when the select is actually rendered.
            dtCombo = objRespuesta.ObtenerParametrosIdioma(CodigoCombo, IdIdioma)

            If obligatorio = 1 Then
                tw.AddAttribute("Mandatory", "true")
            Else
                tw.AddAttribute("Mandatory", "false")
            End If

            tw.AddAttribute(HtmlTextWriterAttribute.Class, CSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, NombreId)
            ' Only SoloLectura or an empty answer disables the select. SoloLecturaCombo does not.
            If tipo = HtmlGenEnum.SoloLectura Or strComentario = "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If


            ' Script goes in unchanged as the onchange handler. When it is empty, no handler is
            ' written.
            If Script <> "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Onchange, Script)
            End If

            tw.RenderBeginTag(HtmlTextWriterTag.Select)
            ' This option is added after the select tag opens, so the empty value goes on the
            ' first option. It posts "" when nothing is chosen.
            tw.AddAttribute(HtmlTextWriterAttribute.Value, "")
            tw.RenderBeginTag(HtmlTextWriterTag.Option)

            ' TextoCombo replaces the dashes as the prompt text when it is given.
            If TextoCombo = "" Then
                tw.InnerWriter.Write("---------")
            Else
                tw.InnerWriter.Write(TextoCombo)
            End If

            tw.RenderEndTag()

            ' Each row gives the option value from its CodigoCombo column and the visible text
            ' from DescripcionParametro. Any row whose code string equals strComentario gets
            ' selected.
            For Each dtRow In dtCombo.Rows
                tw.AddAttribute(HtmlTextWriterAttribute.Value, dtRow("CodigoCombo").ToString)
                If dtRow("CodigoCombo").ToString = strComentario Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                tw.RenderBeginTag(HtmlTextWriterTag.Option)
                tw.InnerWriter.Write(dtRow("DescripcionParametro").ToString)
                tw.RenderEndTag()
            Next

            tw.RenderEndTag()
        End If
        strVal = w.ToString
        If Label <> "" Then
            strVal = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strVal
        End If
        Return strVal
    End Function
#End Region

#Region "Boton"

    ''' <summary>
    ''' Renders a button that runs Script. IdNemotecnico, IdValor and Diferenciador build its id and
    ''' name. In print mode the method returns an empty string.
    ''' </summary>
    Public Function GetButton(ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal Diferenciador As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Script As String, ByVal Label As String, ByVal match As Boolean) As String
        Dim CSS As String

        Dim sw As New StringWriter()
        Dim tw As New HtmlTextWriter(sw)

        ' Nothing is written when printing, so the result is "".
        If print = False Then
            CSS = "selectEntryDisabled"

            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            ' The name uses a "btn_" prefix, unlike the other controls, which take their name from
            ' strNombre.
            tw.AddAttribute(HtmlTextWriterAttribute.Name, "btn_" & IdNemotecnico & "_" & IdValor & "_" & Diferenciador.ToString)

            Select Case tipo
                Case HtmlGenEnum.SoloLectura, HtmlGenEnum.SoloLecturaCombo
                    tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                Case HtmlGenEnum.LecturaEscritura
                    ' In read-write mode the button is enabled only when match is True, and then
                    ' it gets the "button" class.
                    If match = False Then
                        tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                    Else
                        CSS = "button"
                    End If
                Case HtmlGenEnum.SoloEscritura
                    tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
            End Select
            tw.AddAttribute(HtmlTextWriterAttribute.Class, CSS)

            If Script <> "" Then
                ' With Script "doX()" the handler is "doX();return false;". Returning false
                ' cancels the submit, so the button runs the script without posting the form.
                tw.AddAttribute(HtmlTextWriterAttribute.Onclick, Script & ";return false;")
            End If

            ' With no Script there is no onclick, so clicking this submit-type input posts the
            ' form.
            tw.AddAttribute(HtmlTextWriterAttribute.Type, "submit")
            tw.AddAttribute(HtmlTextWriterAttribute.Value, Label)
            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()
        End If

        Return sw.ToString()
    End Function

#End Region

#Region " Tipo de Integracion Hora"
    ''' <summary>
    ''' Renders a text input for a time, 5 characters long when called from the dispatcher. It
    ''' follows the same access and mandatory rules as the comment box.
    ''' </summary>
    Public Function GetHora(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
ByVal Diferenciador As Integer, ByVal Tamaño As Integer, ByVal LongitudMaxima As Integer, ByVal Decimales As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Label As String, ByVal obligatorio As Integer) As String

        Dim strTexto As String
        Dim strTipo As String = "text"

        Dim strLabelCSS As String
        If print Then
            strLabelCSS = "textboxEntryPrint"
        Else
            strLabelCSS = "textboxEntryDisabled"

        End If
        Dim w As New StringWriter()
        Dim tw As New HtmlTextWriter(w)

        Dim strNameText As String = strNombre
        Select Case tipo
            Case HtmlGenEnum.SoloLectura, HtmlGenEnum.SoloLecturaCombo
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            Case HtmlGenEnum.LecturaEscritura
                If strComentario = "" Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                Else
                    strLabelCSS = "textboxEntry"
                End If
            Case HtmlGenEnum.SoloEscritura
                tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
        End Select

        If obligatorio = 1 Then
            tw.AddAttribute("Mandatory", "true")
        Else
            tw.AddAttribute("Mandatory", "false")
        End If

        tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
        tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
        tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameText)
        ' The element id has "_h_" before the diferenciador, for example "tdAB_t3_h_2". The label
        ' id below has no "_h_".
        tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_h_" & Diferenciador.ToString)

        tw.AddAttribute(HtmlTextWriterAttribute.Size, Tamaño.ToString)
        tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, LongitudMaxima.ToString)

        tw.AddAttribute(HtmlTextWriterAttribute.Value, strComentario)

        tw.RenderBeginTag(HtmlTextWriterTag.Input)
        tw.RenderEndTag()

        strTexto = w.ToString
        If Label <> "" Then
            strTexto = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strTexto
        End If

        Return strTexto

    End Function

#End Region

#Region "Combo Año"
    ''' <summary>
    ''' Renders a year dropdown from 1960 up to the current year. In print mode it renders a short
    ''' text box instead.
    ''' </summary>
    Public Function GetComboAño(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, _
    ByVal strComentario As String, ByVal Diferenciador As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Label As String, ByVal obligatorio As Integer) As String

        Dim strTexto As String
        Dim strTipo As String = "text"

        Dim strLabelCSS As String
        Dim strTamaño As String = "5"
        Dim strLongitudMaxima As String = "4"

        Dim w As New StringWriter()
        Dim tw As New HtmlTextWriter(w)

        Dim strNameText As String = strNombre

        ' The print text box is 5 wide with a maximum of 4 characters and gets no value.
        If print Then
            strLabelCSS = "textboxEntryPrint"
            tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameText)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Size, strTamaño)
            tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, strLongitudMaxima)
            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()

        Else
            strLabelCSS = "selectEntryDisabled"

            If obligatorio = 1 Then
                tw.AddAttribute("Mandatory", "true")
            Else
                tw.AddAttribute("Mandatory", "false")
            End If

            tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameText)
            ' Same disabling rule as the other combos: SoloLectura or an empty answer.
            If tipo = HtmlGenEnum.SoloLectura Or strComentario = "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If

            tw.RenderBeginTag(HtmlTextWriterTag.Select)
            tw.AddAttribute(HtmlTextWriterAttribute.Value, "")
            tw.RenderBeginTag(HtmlTextWriterTag.Option)

            tw.InnerWriter.Write("------")
            tw.RenderEndTag()

            Dim añoActual As Integer = Date.Now().Year()

            ' Years go upward, oldest first, and the current year is the last option.
            Dim i As Integer = 1960
            While i <= añoActual
                tw.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString)
                ' Preselects only when the answer is exactly the four-digit year string.
                If i.ToString = strComentario Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                tw.RenderBeginTag(HtmlTextWriterTag.Option)
                tw.InnerWriter.Write(i)
                tw.RenderEndTag()
                i = i + 1
            End While

            tw.RenderEndTag()

        End If

        strTexto = w.ToString

        If Label <> "" Then
            strTexto = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strTexto
        End If

        Return strTexto

    End Function

#End Region

#Region " Tipo de Integracion Comentario MedDRA"
    ''' <summary>
    ''' Renders a comment text input and registers jQuery autocomplete for it on the current page.
    ''' The label here is plain text and not a label element.
    ''' </summary>
    Public Function GetComentarioMedDRA(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
    ByVal Diferenciador As Integer, ByVal Tamaño As Integer, ByVal LongitudMaxima As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Label As String, ByVal obligatorio As Integer) As String


        Dim strTexto As String
        Dim strTipo As String = "text"

        Dim strLabelCSS As String
        If print Then
            strLabelCSS = "textboxEntryPrint"
        Else
            strLabelCSS = "textboxEntryDisabled"

        End If
        Dim w As New StringWriter()
        Dim tw As New HtmlTextWriter(w)

        Dim strNameText As String = strNombre
        Select Case tipo
            Case HtmlGenEnum.SoloLectura, HtmlGenEnum.SoloLecturaCombo
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            Case HtmlGenEnum.LecturaEscritura
                If strComentario = "" Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                Else
                    strLabelCSS = "textboxEntry"
                End If
            Case HtmlGenEnum.SoloEscritura
                tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
        End Select

        If obligatorio = 1 Then
            tw.AddAttribute("Mandatory", "true")
        Else
            tw.AddAttribute("Mandatory", "false")
        End If

        tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
        tw.AddAttribute(HtmlTextWriterAttribute.Name, strNameText)
        tw.AddAttribute(HtmlTextWriterAttribute.Class, strLabelCSS)
        tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)

        tw.AddAttribute(HtmlTextWriterAttribute.Size, Tamaño.ToString)
        tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, LongitudMaxima.ToString)

        tw.AddAttribute(HtmlTextWriterAttribute.Value, strComentario)

        tw.RenderBeginTag(HtmlTextWriterTag.Input)
        tw.RenderEndTag()

        strTexto = w.ToString

        If Label <> "" Then
            ' The label is joined as plain text with a space, so no "_sl" label element exists for
            ' this field.
            strTexto = Label & " " & strTexto
        End If

        Dim objScriptSource As New StringBuilder
        ' The script binds autocomplete on the input's id to AutocompleteData.ashx. Lookups start
        ' after 3 typed characters, show at most 15 results and keep up to 16 cached queries.
        objScriptSource.AppendLine("$('#" + "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString + "').autocomplete('AutocompleteData.ashx', { minChars: 3, matchContains: true, matchSubset: false, max: 15, cacheLength: 16 });")

        ' The current handler is converted to Page. Outside a Page request, such as inside a
        ' generic handler, this conversion throws.
        Dim pageMember As Page = HttpContext.Current.Handler

        ' The control id is the script key, so a second call for the same field in one request
        ' does not add a second copy. True wraps the code in script tags.
        pageMember.ClientScript.RegisterStartupScript(Me.GetType, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString, objScriptSource.ToString, True)

        Return strTexto

    End Function

#End Region

#Region " Combo Distrito Lima"
    ''' <summary>
    ''' Renders a district dropdown for Lima, filled from either of two business-layer queries. Its
    ''' markup otherwise follows GetCombo. IdIdioma is accepted but not used in building the list.
    ''' </summary>
    Public Function GetComboDistritoLima(ByVal strNombre As String, ByVal IdNemotecnico As String, ByVal IdValor As String, ByVal strComentario As String, _
    ByVal Diferenciador As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal Script As String, _
    ByVal TextoCombo As String, ByVal IdIdioma As String, ByVal Label As String, ByVal obligatorio As Integer, ByVal ExcCallao As Boolean) As String

        Dim strTipo As String = "text"
        Dim dtDistrito As DataTable
        Dim CSS As String
        Dim strTamaño As String = "50"
        Dim strLongitudMaxima As String = "50"
        Dim dtRow As DataRow
        Dim strVal As String

        Dim w As New StringWriter()
        Dim tw As New HtmlTextWriter(w)
        Dim NombreId As String = strNombre

        If print Then
            CSS = "textboxEntryPrint"
            tw.AddAttribute(HtmlTextWriterAttribute.Class, CSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Type, strTipo)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, NombreId)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Size, strTamaño)
            tw.AddAttribute(HtmlTextWriterAttribute.Maxlength, strLongitudMaxima)
            tw.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
            tw.RenderBeginTag(HtmlTextWriterTag.Input)
            tw.RenderEndTag()
        Else
            CSS = "selectEntryDisabled"
            ' False uses ObtenerDistritos with a fixed code. True uses the list that excludes
            ' Callao.
            If ExcCallao = False Then
                dtDistrito = objRespuesta.ObtenerDistritos("0011501")
            Else
                dtDistrito = objRespuesta.ObtenerDistritoLimaExcCallao
            End If

            If obligatorio = 1 Then
                tw.AddAttribute("Mandatory", "true")
            Else
                tw.AddAttribute("Mandatory", "false")
            End If

            tw.AddAttribute(HtmlTextWriterAttribute.Class, CSS)
            tw.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_t" & IdValor & "_" & Diferenciador.ToString)
            tw.AddAttribute(HtmlTextWriterAttribute.Name, NombreId)
            ' Same disabling rule as GetCombo: SoloLectura or an empty answer.
            If tipo = HtmlGenEnum.SoloLectura Or strComentario = "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If


            If Script <> "" Then
                tw.AddAttribute(HtmlTextWriterAttribute.Onchange, Script)
            End If

            tw.RenderBeginTag(HtmlTextWriterTag.Select)
            tw.AddAttribute(HtmlTextWriterAttribute.Value, "")
            tw.RenderBeginTag(HtmlTextWriterTag.Option)

            If TextoCombo = "" Then
                tw.InnerWriter.Write("---------")
            Else
                tw.InnerWriter.Write(TextoCombo)
            End If

            tw.RenderEndTag()

            ' The option value comes from CodigoUbigeo and the text from DescripcionUbigeo. The
            ' stored answer must equal the code string to be selected.
            For Each dtRow In dtDistrito.Rows
                tw.AddAttribute(HtmlTextWriterAttribute.Value, dtRow("CodigoUbigeo").ToString)
                If dtRow("CodigoUbigeo").ToString = strComentario Then
                    tw.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                tw.RenderBeginTag(HtmlTextWriterTag.Option)
                tw.InnerWriter.Write(dtRow("DescripcionUbigeo").ToString)
                tw.RenderEndTag()
            Next

            tw.RenderEndTag()
        End If
        strVal = w.ToString
        If Label <> "" Then
            strVal = "<label id=""td" & IdNemotecnico & "_sl" & IdValor & "_" & Diferenciador & """>" & Label & "</label> " & strVal
        End If
        Return strVal
    End Function

#End Region

End Class
