Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ClassBusiness.BusinessLayer

''' <summary>
''' One instance of each business-layer helper is created with every HtmlObjects object and shared
''' by all its methods. The methods never write a field, so everything a call produces leaves
''' through its return value and its ByRef parameters.
''' </summary>
Public Class HtmlObjects
    ''' <summary>
    ''' Supplies saved answers through ObtenerRespuesta and ObtenerRespuestaValor, and the rows
    ''' behind the district, department, parameter-list and free-ID selects.
    ''' </summary>
    Private objRespuesta As New CBRespuesta
    ''' <summary>
    ''' Supplies each question's options, the per-option script overrides and the nested controls
    ''' that the option-list methods render inside each option's cell.
    ''' </summary>
    Private objEtiqueta As New CBEtiqueta
    ''' <summary>
    ''' Used only by reemplazar and reemplazarEnCalculo, to fetch calculation expressions and the
    ''' questions they reference.
    ''' </summary>
    Private objFormato As New CBFormato
    ''' <summary>
    ''' Renders the markup for each nested control attached to an option; its returned string is
    ''' written verbatim into the option's cell.
    ''' </summary>
    Private objHtmlGenOpciones As New HtmlGenOpciones

    ''' <summary>
    ''' Returns a bordered table of radio buttons, one per option of the question. The first saved
    ''' Valor decides which option is checked, and only that option's nested controls get the saved
    ''' comment and a True selection flag. modo and NumCol decide how cells are grouped into rows,
    ''' and tipo decides click handling and checking.
    ''' </summary>
    Public Function GetListRadio(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer _
                                 , ByRef strScript As String, ByRef conRespuesta As Boolean, ByVal IdIdioma As String, ByVal modo As OptionMode, ByVal NumCol As Integer) As String

        Dim strRdb As String = ""
        Dim dtOpcionesPregunta = objEtiqueta.ObtenerOpcionesPregunta(IdPregunta)
        ' With no option rows nothing is rendered, not even an empty table; the caller gets an
        ' empty string and strScript and conRespuesta are left as they came in.
        If dtOpcionesPregunta.Rows.Count > 0 Then
            ' The writer only appends to this StringWriter; the text is read once, after the table
            ' tag has been closed.
            Dim sw As New StringWriter()
            Dim htmlTW As New HtmlTextWriter(sw)

            Dim strType As String = "radio"

            Dim strClase As String = ""
            ' print only switches the label class; inputs, scripts and nested controls are
            ' produced the same way in both cases.
            If (print) Then
                strClase = "body_textPrint"
            Else
                strClase = "body_text"
            End If

            Dim strValorRdb As String = ""
            Dim dtValores As DataTable = Nothing

            ' HtmlTextWriter holds attributes added with AddAttribute until the next
            ' RenderBeginTag, which writes them onto that tag and clears them. Each block of
            ' AddAttribute calls below must therefore come directly before the tag it belongs to.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Border, "0")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Table)

            ' All radios of the question share this name, which is what makes the browser treat
            ' them as one exclusive group. Example: IdFormato "a-b", IdSeccion "c" and IdPregunta
            ' "d-e" give "Va_bcd_e", which becomes "VA_BCD_E" where it is used as the name.
            Dim strNemotecnicoRadio As String = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
            ' In Registro no saved answer is read and dtValores stays Nothing; every later use of
            ' dtValores is behind the same tipo test, which is what keeps it from being
            ' dereferenced there.
            If (tipo <> HtmlGenEnum.Registro) Then
                'Trae el valor de la respuesta
                dtValores = objRespuesta.ObtenerRespuestaValor(IdCabecera, IdFormato, IdSeccion, IdPregunta)
                ' Only the first saved row's Valor picks the checked option. conRespuesta turns
                ' True as soon as any saved row exists, even if its Valor matches no option.
                If (dtValores.Rows.Count > 0) Then
                    strValorRdb = dtValores.Rows(0)("Valor").ToString()
                    conRespuesta = True
                End If
            End If
            ' Horizontal opens one shared row before the loop and closes it after; Vertical
            ' instead opens and closes a row for each option inside the loop.
            If (modo = OptionMode.Horizontal) Then
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
            End If
            ' Each option yields one cell holding its input, its label, and then its nested
            ' controls, each control followed by two hidden icons.
            For Each row As DataRow In dtOpcionesPregunta.Rows
                Dim strScriptOpcion As String = ""
                ' The hidden-option table is fetched again for every option with the same three
                ' ids and then narrowed to the current value by the filter below. New Guid throws
                ' a FormatException when any of the three id strings is not in a GUID format.
                Dim dtValoresOculto As DataTable = objEtiqueta.ObtenerOpcionesPreguntaOculta(New Guid(IdFormato), New Guid(IdSeccion), New Guid(IdPregunta))
                Dim strIdEtiqueta As String = row("IdEtiqueta").ToString()
                Dim strIdValor As String = row("IdValor").ToString()
                Dim strGlosa As String = row("Glosa").ToString()
                ' strIdValor goes into the filter expression without quotes, so it is compared as
                ' a number against the IdValor column.
                dtValoresOculto.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvValoresOculto As DataView = dtValoresOculto.DefaultView
                ' A stored Script for this value replaces the default click call. No matching row,
                ' or a matching row with a null Script, falls back to radiobuttonactiva_txt. Both
                ' arguments of the default call are inserted unquoted, so they reach JavaScript as
                ' expressions: IdNemotecnico P12 and value 3 give radiobuttonactiva_txt(P12, 3).
                If (Not dvValoresOculto.Count <= 0 AndAlso dvValoresOculto(0).Row.IsNull("Script") = False) Then
                    strScriptOpcion = dvValoresOculto(0)("Script")
                Else
                    strScriptOpcion = "radiobuttonactiva_txt(" + IdNemotecnico + ", " + strIdValor + ")"
                End If

                ' In Vertical each option gets its own row, which is closed right after the cell.
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                End If
                'start td
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Td)
                ' The cell tag is already open, so these attributes land on the input rendered
                ' after the Select Case, not on the cell. The input id joins IdNemotecnico and the
                ' value, for example tdP12_3 for IdNemotecnico P12 and value 3.
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_" + strIdValor)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnicoRadio.ToUpper())
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strIdValor)

                ' Registro attaches the click script only. EdicionEnable attaches it and checks
                ' the saved option. SoloLectura replaces it with return false but still checks the
                ' saved option. Any other tipo, such as EdicionDisable, gets neither a click
                ' handler nor a checked state.
                Select Case tipo
                    Case HtmlGenEnum.Registro
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                    Case HtmlGenEnum.EdicionEnable
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                        If (strIdValor = strValorRdb) Then
                            ' The saved option's script is also written into strScript as a
                            ' page-level block that runs outside any click. The script is
                            ' split on ";". Every part whose "false" appears after its first
                            ' character is lower-cased and appended once. The block is added
                            ' to strScript even when no part matched.
                            If strScriptOpcion <> "" Then
                                Dim arStrRes As String()
                                Dim strRes As String = ""
                                ' Example: a script a(false);b(1);c(x,FALSE); splits into four
                                ' parts, the last one empty. a(false) and c(x,false) have false
                                ' past their first character and are kept; b(1) and the empty part
                                ' give -1 and are dropped. strRes becomes a(false);c(x,false);.
                                arStrRes = strScriptOpcion.Split(";")
                                For Each st As String In arStrRes
                                    If (st.ToLower.IndexOf("false") > 0) Then
                                        strRes = strRes + st.ToLower + ";"
                                    End If
                                Next
                                strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                            End If
                            ' Checking needs this option's value to equal the saved Valor as text,
                            ' so a saved 03 does not check an option whose value is 3.
                            htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                        End If
                    Case HtmlGenEnum.SoloLectura
                        ' return false cancels the browser's default click action, which keeps the
                        ' radio from changing.
                        htmlTW.AddAttribute("onClick", "return false;")
                        ' The saved option on a read-only page is replayed by the same rule as in
                        ' EdicionEnable, so its false-bearing calls still run at page level.
                        If (strIdValor = strValorRdb) Then
                            If strScriptOpcion <> "" Then
                                Dim arStrRes As String()
                                Dim strRes As String = ""
                                arStrRes = strScriptOpcion.Split(";")
                                For Each st As String In arStrRes
                                    If (st.ToLower.IndexOf("false") > 0) Then
                                        strRes = strRes + st.ToLower + ";"
                                    End If
                                Next
                                strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                            End If
                            htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                        End If
                End Select

                ' Rendering the input uses up every attribute queued since the cell opened; the
                ' immediate RenderEndTag closes it with no content.
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
                htmlTW.RenderEndTag()

                ' The label has its own id, td plus IdNemotecnico plus _l plus the value (for
                ' example tdP12_l3), so client code can reach the text apart from the input.
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_l" + strIdValor)
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
                ' InnerWriter writes straight to the StringWriter without HTML encoding, so the
                ' &nbsp; entities and any markup inside Glosa reach the page unchanged.
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.InnerWriter.Write(strGlosa)
                ' Read-only output also shows each option's raw value in a small subscript after
                ' its text.
                If (tipo = HtmlGenEnum.SoloLectura) Then
                    htmlTW.InnerWriter.Write("&nbsp;<sub style=""font-size:9px"">" + strIdValor + "</sub>")
                End If
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.RenderEndTag()

                ' Nested controls are fetched by the option's label id and value, and then
                ' filtered again on IdValor through the table's default view before they are
                ' rendered inside the same cell.
                Dim dtControles As DataTable = objEtiqueta.ObtenerControles(strIdEtiqueta, strIdValor)
                dtControles.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvControles As DataView = dtControles.DefaultView
                ' When the option has more than one nested control, a 23-pixel spacer is written
                ' first so the controls start indented.
                If (dvControles.Count > 1) Then
                    htmlTW.InnerWriter.Write("<span style='margin-left:23px'></span>")
                End If
                For Each drv As DataRowView In dvControles
                    ' IdControl, Longitud, Decimales and Obligatorio are converted to Integer
                    ' without a null check, so those columns must hold values. Label, IdCombo,
                    ' Script and TextoCombo are optional and stay empty or 0 when null.
                    Dim IdControl As Integer = drv("IdControl")
                    Dim strAccion As String = drv("IdAccion").ToString()
                    Dim intLongitud As Integer = drv("Longitud")
                    Dim intDecimales As Integer = drv("Decimales")
                    Dim intObligatorio As Integer = drv("Obligatorio")
                    Dim intIdCombo As Integer = 0
                    Dim strComentario As String = ""
                    Dim strScriptCtrl As String = ""
                    Dim strValorPorDefecto As String = ""
                    Dim strLabel As String = ""
                    If (Not drv.Row.IsNull("Label")) Then
                        strLabel = drv("Label").ToString()
                    End If
                    If (Not drv.Row.IsNull("IdCombo")) Then
                        intIdCombo = drv("IdCombo")
                    End If
                    If (Not drv.Row.IsNull("Script")) Then
                        strScriptCtrl = drv("Script").ToString()
                    End If
                    If (Not drv.Row.IsNull("TextoCombo")) Then
                        strValorPorDefecto = drv("TextoCombo").ToString()
                    End If
                    ' Comments exist only in the saved-answer table, which is loaded only outside
                    ' Registro.
                    If (tipo <> HtmlGenEnum.Registro) Then
                        ' Setting RowFilter changes the shared DefaultView of dtValores. The
                        ' earlier Rows(0) read goes to the table directly and is not affected by
                        ' this filter.
                        Dim dvComentarios As DataView = dtValores.DefaultView
                        ' The filter uses IdControl alone, so the first saved row for that control
                        ' supplies the comment, whatever its Valor.
                        dvComentarios.RowFilter = "IdControl = " + IdControl.ToString()
                        If (dvComentarios.Count > 0) Then
                            strComentario = dvComentarios(0)("Comentario").ToString()
                        End If
                    End If
                    ' The saved option's controls get the comment and True; every other option's
                    ' controls get an empty comment and False. The control name prefix is the
                    ' upper-cased group name plus the value, for example VA_BCD_E_3.
                    If (strIdValor = strValorRdb) Then
                        htmlTW.Write(objHtmlGenOpciones.GetAccionRespuesta(strAccion, intIdCombo, strNemotecnicoRadio.ToUpper() + "_" + strIdValor, IdNemotecnico, strIdValor, _
                                                                           IdControl, strComentario, intLongitud, intDecimales, print, tipo, strScriptCtrl, strValorPorDefecto, IdIdioma, strLabel, True, intObligatorio))
                    Else
                        htmlTW.Write(objHtmlGenOpciones.GetAccionRespuesta(strAccion, intIdCombo, strNemotecnicoRadio.ToUpper() + "_" + strIdValor, IdNemotecnico, strIdValor, _
                                                                           IdControl, "", intLongitud, intDecimales, print, tipo, strScriptCtrl, strValorPorDefecto, IdIdioma, strLabel, False, intObligatorio))
                    End If
                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen exclamation
                    htmlTW.WriteEncodedText("  ")
                    ' A hidden alert icon for each nested control. Its id, such as tdP12_e3_5 for
                    ' value 3 and control 5, lets client code show it for that one control.
                    htmlTW.WriteEncodedText("  ")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_e" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    ' VirtualPathUtility.ToAbsolute turns the ~ path into one rooted at the
                    ' application's virtual directory, so the image resolves even when the site
                    ' runs under a subfolder.
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()

                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen Warning
                    htmlTW.WriteEncodedText("  ")
                    ' The pending icon follows the same pattern with _w in place of _e, for
                    ' example tdP12_w3_5.
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_w" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/pending.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()
                    htmlTW.WriteEncodedText("  ")


                Next

                'end td
                htmlTW.RenderEndTag()
                ' Vertical closes the option's row here and skips the column logic, which only
                ' applies to the shared Horizontal row.
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderEndTag()
                    Continue For
                End If
                ' With NumCol above 1, the shared row is broken after every NumCol options,
                ' counted by 1-based position. Example: NumCol 3 and 7 options break after the 3rd
                ' and 6th, giving rows of 3, 3 and 1. With exactly 6 options, the break after the
                ' 6th opens a row that stays empty until it is closed after the loop. NumCol 0 or
                ' 1 keeps every option on one row.
                If (NumCol > 1) Then
                    If ((dtOpcionesPregunta.Rows.IndexOf(row) + 1) Mod NumCol = 0) Then
                        htmlTW.RenderEndTag()
                        htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                    End If
                End If


            Next
            ' Closes the row opened before the loop, or the last row opened by a column break.
            If (modo = OptionMode.Horizontal) Then
                htmlTW.RenderEndTag()
            End If
            ' Closes the table. The begin and end tags must balance at this point for sw to hold
            ' complete markup.
            htmlTW.RenderEndTag()
            strRdb = sw.ToString()
        End If
        Return strRdb
    End Function

    ''' <summary>
    ''' Returns a bordered table of checkboxes, one per option, all sharing the group name so that
    ''' every ticked value is posted under it. Unlike the radio list, each option is compared with
    ''' all saved rows. Every ticked option sets conRespuesta, appends its own replay block to
    ''' strScript, and passes its own comments and a True flag to its nested controls. No options
    ''' gives an empty string.
    ''' </summary>
    Public Function GetOpcionesMultiples(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer _
                                         , ByRef strScript As String, ByRef conRespuesta As Boolean, ByVal IdIdioma As String, ByVal modo As OptionMode, ByVal NumCol As Integer) As String

        Dim strRdb As String = ""
        Dim dtOpcionesPregunta = objEtiqueta.ObtenerOpcionesPregunta(IdPregunta)
        If dtOpcionesPregunta.Rows.Count > 0 Then
            Dim sw As New StringWriter()
            Dim htmlTW As New HtmlTextWriter(sw)

            ' The class value here is "chebox"; GetOpcionesMultiplesV2 uses "textbox". The markup
            ' is otherwise the same.
            Dim strTypeCss As String = "chebox"
            Dim strType As String = "checkbox"

            Dim strClase As String = ""
            If (print) Then
                strClase = "body_textPrint"
            Else
                strClase = "body_text"
            End If

            Dim dtValores As DataTable = Nothing

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Border, "0")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Table)

            ' Same naming rule as the radio list; the name is upper-cased where it is applied to
            ' each checkbox.
            Dim strNemotecnico As String = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
            ' Unlike the radio list, nothing is taken from dtValores before the loop; conRespuesta
            ' is set per ticked option further down.
            If (tipo <> HtmlGenEnum.Registro) Then
                'Trae el valor de la respuesta
                dtValores = objRespuesta.ObtenerRespuestaValor(IdCabecera, IdFormato, IdSeccion, IdPregunta)
            End If
            If (modo = OptionMode.Horizontal) Then
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
            End If

            ' Each option yields one cell with its checkbox, label and nested controls, laid out
            ' by modo and NumCol as in the radio list.
            For Each row As DataRow In dtOpcionesPregunta.Rows
                Dim strScriptOpcion As String = ""
                Dim isSelectedValorPorDefecto As Boolean = False

                ' As in the radio list, the hidden-option table is reloaded for every option and
                ' narrowed to its value. Non-GUID id strings make New Guid throw.
                Dim dtValoresOculto As DataTable = objEtiqueta.ObtenerOpcionesPreguntaOculta(New Guid(IdFormato), New Guid(IdSeccion), New Guid(IdPregunta))
                Dim strIdEtiqueta As String = row("IdEtiqueta").ToString()
                Dim strIdValor As String = row("IdValor").ToString()
                Dim strGlosa As String = row("Glosa").ToString()
                dtValoresOculto.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvValoresOculto As DataView = dtValoresOculto.DefaultView
                If (Not dvValoresOculto.Count <= 0 AndAlso dvValoresOculto(0).Row.IsNull("Script") = False) Then
                    strScriptOpcion = dvValoresOculto(0)("Script")
                Else
                    ' The default call passes this.checked first, so it receives the box's new
                    ' state. Example: IdNemotecnico P12 and value 3 give
                    ' opcionmultiple_txt(this.checked, P12, 3).
                    strScriptOpcion = "opcionmultiple_txt(this.checked, " + IdNemotecnico + ", " + strIdValor + ")"
                End If
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                End If
                'start td
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Td)
                ' The cell is already open, so these attributes go onto the checkbox rendered
                ' after the Select Case. Ids follow the radio pattern, for example tdP12_3.
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_" + strIdValor)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strTypeCss)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico.ToUpper())
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strIdValor)

                ' Registro only attaches the click script. EdicionEnable and SoloLectura tick the
                ' box when a saved row holds this value, and SoloLectura also cancels clicks with
                ' return false. Other tipo values leave the box unticked and without a handler.
                Select Case tipo
                    Case HtmlGenEnum.Registro
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                    Case HtmlGenEnum.EdicionEnable
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                        If Not dtValores Is Nothing Then
                            ' The filter compares the saved Valor column with this option's value,
                            ' unquoted. The same DefaultView is refiltered for comments below and
                            ' again for the next option, so this filter only holds until then.
                            dtValores.DefaultView.RowFilter = "Valor = " + strIdValor
                            Dim dvValores As DataView = dtValores.DefaultView
                            If dvValores.Count > 0 Then
                                ' This flag is later passed as the selection argument of
                                ' GetAccionRespuesta for every nested control of this option.
                                isSelectedValorPorDefecto = True
                                If strScriptOpcion <> "" Then
                                    Dim arStrRes As String()
                                    Dim strRes As String = ""
                                    Dim st As String
                                    arStrRes = strScriptOpcion.Split(";")
                                    For Each str As String In arStrRes
                                        st = str
                                        ' Unlike the radio replay, parts that mention this.checked
                                        ' are also kept, with this.checked turned into true,
                                        ' because at page level this is not the checkbox. Example:
                                        ' opcionmultiple_txt(this.checked, P12, 3) becomes
                                        ' opcionmultiple_txt(true, p12, 3); the whole part is
                                        ' lower-cased, arguments included.
                                        If (str.ToLower.IndexOf("false") > 0 Or str.ToLower.IndexOf("this.checked") > 0) Then
                                            If str.ToLower.IndexOf("this.checked") > 0 Then
                                                st = str.ToLower.Replace("this.checked", "true")
                                            End If
                                            strRes = strRes + st.ToLower + ";"

                                        End If

                                    Next
                                    ' The block is appended once for each ticked option, even when
                                    ' no part passed the test and strRes is empty.
                                    strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                                End If
                                htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                                ' conRespuesta becomes True at the first ticked option, and
                                ' nothing in this method sets it back to False.
                                conRespuesta = True
                            End If
                        End If

                    Case HtmlGenEnum.SoloLectura
                        ' Clicks are cancelled so the box keeps its saved state. Saved options are
                        ' still ticked, and their replay scripts are still queued.
                        htmlTW.AddAttribute("onClick", "return false;")
                        If Not dtValores Is Nothing Then
                            dtValores.DefaultView.RowFilter = "Valor = " + strIdValor
                            Dim dvValores As DataView = dtValores.DefaultView
                            If dvValores.Count > 0 Then
                                isSelectedValorPorDefecto = True
                                If strScriptOpcion <> "" Then
                                    Dim arStrRes As String()
                                    Dim strRes As String = ""
                                    Dim st As String

                                    arStrRes = strScriptOpcion.Split(";")
                                    For Each str As String In arStrRes
                                        st = str
                                        ' This is the same keep-and-rewrite rule as in
                                        ' EdicionEnable: parts with false or this.checked past the
                                        ' first character are kept, lower-cased, and this.checked
                                        ' becomes true.
                                        If (str.ToLower.IndexOf("false") > 0 Or str.ToLower.IndexOf("this.checked") > 0) Then
                                            If str.ToLower.IndexOf("this.checked") > 0 Then
                                                st = str.ToLower.Replace("this.checked", "true")
                                            End If
                                            strRes = strRes + st.ToLower + ";"

                                        End If

                                    Next
                                    strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                                End If
                                htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                                conRespuesta = True
                            End If
                        End If

                End Select


                ' Renders the checkbox with every attribute queued since the cell opened,
                ' including checked for saved values.
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
                htmlTW.RenderEndTag()

                htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_l" + strIdValor)
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.InnerWriter.Write(strGlosa)
                ' Read-only output also prints the raw value in a subscript next to the option
                ' text.
                If (tipo = HtmlGenEnum.SoloLectura) Then
                    htmlTW.InnerWriter.Write("&nbsp;<sub style=""font-size:9px"">" + strIdValor + "</sub>")
                End If
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.RenderEndTag()

                Dim dtControles As DataTable = objEtiqueta.ObtenerControles(strIdEtiqueta, strIdValor)
                ' Refiltering on IdValor keeps only this option's controls from whatever
                ' ObtenerControles returned.
                dtControles.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvControles As DataView = dtControles.DefaultView
                ' More than one nested control gets a 23-pixel indent spacer before the first one.
                If (dvControles.Count > 1) Then
                    htmlTW.InnerWriter.Write("<span style='margin-left:23px'></span>")
                End If
                For Each drv As DataRowView In dvControles
                    Dim IdControl As Integer = drv("IdControl")
                    Dim strAccion As String = drv("IdAccion").ToString()
                    Dim intLongitud As Integer = drv("Longitud")
                    Dim intDecimales As Integer = drv("Decimales")
                    Dim intObligatorio As Integer = drv("Obligatorio")
                    Dim intIdCombo As Integer = 0
                    Dim strComentario As String = ""
                    Dim strScriptCtrl As String = ""
                    Dim strValorPorDefecto As String = ""
                    Dim strLabel As String = ""

                    If (Not drv.Row.IsNull("Label")) Then
                        strLabel = drv("Label").ToString()
                    End If
                    If (Not drv.Row.IsNull("IdCombo")) Then
                        intIdCombo = drv("IdCombo")
                    End If
                    If (Not drv.Row.IsNull("Script")) Then
                        strScriptCtrl = drv("Script").ToString()
                    End If
                    If (Not drv.Row.IsNull("TextoCombo")) Then
                        strValorPorDefecto = drv("TextoCombo").ToString()
                    End If

                    ' This filter matches both the option's value and the control, so each ticked
                    ' option keeps its own comments. It also replaces the Valor-only filter set
                    ' above on the same view.
                    If (tipo <> HtmlGenEnum.Registro) Then
                        Dim dvComentarios As DataView = dtValores.DefaultView
                        dvComentarios.RowFilter = "Valor = " + strIdValor + " AND IdControl = " + IdControl.ToString()
                        If (dvComentarios.Count > 0) Then
                            strComentario = dvComentarios(0)("Comentario").ToString()
                        End If
                    End If

                    ' Every control gets the comment found for it and the option's ticked state.
                    ' For an unticked option the comment is empty because no saved row has its
                    ' value.
                    htmlTW.Write(objHtmlGenOpciones.GetAccionRespuesta(strAccion, intIdCombo, strNemotecnico.ToUpper() + "_" + strIdValor, IdNemotecnico, strIdValor, _
                                                                         IdControl, strComentario, intLongitud, intDecimales, print, tipo, strScriptCtrl, strValorPorDefecto, IdIdioma, strLabel, isSelectedValorPorDefecto, intObligatorio))


                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen exclamation
                    htmlTW.WriteEncodedText("  ")
                    htmlTW.WriteEncodedText("  ")
                    ' Hidden alert icon per control, id td plus IdNemotecnico plus _e plus value
                    ' plus _ plus control number, matching the radio list.
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_e" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()

                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen Warning
                    htmlTW.WriteEncodedText("  ")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_w" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/pending.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()
                    htmlTW.WriteEncodedText("  ")


                Next

                'end td
                htmlTW.RenderEndTag()
                ' Vertical rows end with each option; the column break below only runs for the
                ' shared Horizontal row.
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderEndTag()
                    Continue For
                End If
                ' Same column break as the radio list: a new row starts after every NumCol
                ' options, counted by 1-based position.
                If (NumCol > 1) Then
                    If ((dtOpcionesPregunta.Rows.IndexOf(row) + 1) Mod NumCol = 0) Then
                        htmlTW.RenderEndTag()
                        htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                    End If
                End If
            Next
            '''''' fin D Rows
            If (modo = OptionMode.Horizontal) Then
                ' Closes the last Horizontal row before the table itself is closed.
                htmlTW.RenderEndTag()
            End If
            htmlTW.RenderEndTag()
            strRdb = sw.ToString()
        End If
        Return strRdb
    End Function


    ''' <summary>
    ''' Checkbox list rendered like GetOpcionesMultiples, with three differences: option text goes
    ''' through reemplazar with dtPreguntas, the checkbox class is "textbox", and a line break comes
    ''' before the indent spacer when an option has several nested controls. Saved values tick
    ''' boxes, set conRespuesta and queue replay scripts in the same way.
    ''' </summary>
    Public Function GetOpcionesMultiplesV2(ByVal dtPreguntas As DataTable, ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer _
                                           , ByRef strScript As String, ByRef conRespuesta As Boolean, ByVal IdIdioma As String, ByVal modo As OptionMode, ByVal NumCol As Integer) As String

        Dim strRdb As String = ""
        Dim dtOpcionesPregunta = objEtiqueta.ObtenerOpcionesPregunta(IdPregunta)
        If dtOpcionesPregunta.Rows.Count > 0 Then
            Dim sw As New StringWriter()
            Dim htmlTW As New HtmlTextWriter(sw)

            Dim strTypeCss As String = "textbox"
            Dim strType As String = "checkbox"

            Dim strClase As String = ""
            If (print) Then
                strClase = "body_textPrint"
            Else
                strClase = "body_text"
            End If

            Dim dtValores As DataTable = Nothing

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Border, "0")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Table)

            Dim strNemotecnico As String = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
            ' Saved rows are needed only outside Registro. dtValores stays Nothing otherwise, and
            ' every later use is behind a tipo test or a Nothing test.
            If (tipo <> HtmlGenEnum.Registro) Then
                'Trae el valor de la respuesta
                dtValores = objRespuesta.ObtenerRespuestaValor(IdCabecera, IdFormato, IdSeccion, IdPregunta)
            End If
            If (modo = OptionMode.Horizontal) Then
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
            End If

            For Each row As DataRow In dtOpcionesPregunta.Rows
                Dim strScriptOpcion As String = ""
                Dim isSelectedValorPorDefecto As Boolean = False

                ' Reloaded for each option with the same ids and narrowed by the filter below;
                ' non-GUID ids make New Guid throw.
                Dim dtValoresOculto As DataTable = objEtiqueta.ObtenerOpcionesPreguntaOculta(New Guid(IdFormato), New Guid(IdSeccion), New Guid(IdPregunta))
                Dim strIdEtiqueta As String = row("IdEtiqueta").ToString()
                Dim strIdValor As String = row("IdValor").ToString()
                ' Option text is not shown as stored. reemplazar puts a date three months back in
                ' place of ### and replaces each calculation expression with question references
                ' numbered from dtPreguntas row order.
                Dim strGlosa As String = reemplazar(dtPreguntas, IdFormato, IdSeccion, IdPregunta, row("Glosa").ToString())
                dtValoresOculto.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvValoresOculto As DataView = dtValoresOculto.DefaultView
                If (Not dvValoresOculto.Count <= 0 AndAlso dvValoresOculto(0).Row.IsNull("Script") = False) Then
                    strScriptOpcion = dvValoresOculto(0)("Script")
                Else
                    ' The default checkbox call gets this.checked, the question's IdNemotecnico
                    ' and the value, with the last two unquoted.
                    strScriptOpcion = "opcionmultiple_txt(this.checked, " + IdNemotecnico + ", " + strIdValor + ")"
                End If
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                End If
                'start td
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Td)
                ' The attributes queued from here on go onto the checkbox, whose id is td plus
                ' IdNemotecnico plus _ plus the value.
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_" + strIdValor)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strTypeCss)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico.ToUpper())
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strIdValor)

                ' Click handling and ticking follow GetOpcionesMultiples: Registro only scripts,
                ' EdicionEnable scripts and ticks, SoloLectura cancels clicks and ticks, and other
                ' tipo values do neither.
                Select Case tipo
                    Case HtmlGenEnum.Registro
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                    Case HtmlGenEnum.EdicionEnable
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                        If Not dtValores Is Nothing Then
                            ' Saved rows holding this option's value decide the tick. The filter
                            ' stays on the shared view until the comment filter below replaces it.
                            dtValores.DefaultView.RowFilter = "Valor = " + strIdValor
                            Dim dvValores As DataView = dtValores.DefaultView
                            If dvValores.Count > 0 Then
                                isSelectedValorPorDefecto = True
                                If strScriptOpcion <> "" Then
                                    Dim arStrRes As String()
                                    Dim strRes As String = ""
                                    Dim st As String
                                    arStrRes = strScriptOpcion.Split(";")
                                    For Each str As String In arStrRes
                                        st = str
                                        ' Parts with false or this.checked past the first
                                        ' character are kept, and this.checked becomes true
                                        ' because at page level this is not the checkbox.
                                        If (str.ToLower.IndexOf("false") > 0 Or str.ToLower.IndexOf("this.checked") > 0) Then
                                            If str.ToLower.IndexOf("this.checked") > 0 Then
                                                st = str.ToLower.Replace("this.checked", "true")
                                            End If
                                            strRes = strRes + st.ToLower + ";"

                                        End If

                                    Next
                                    ' Each ticked option adds its own script block, which may be
                                    ' empty.
                                    strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                                End If
                                htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                                ' conRespuesta only ever becomes True here; an answer set with no
                                ' ticked option leaves it unchanged.
                                conRespuesta = True
                            End If
                        End If

                    Case HtmlGenEnum.SoloLectura
                        ' Read-only: clicks are cancelled, but saved options are still ticked and
                        ' replayed.
                        htmlTW.AddAttribute("onClick", "return false;")
                        If Not dtValores Is Nothing Then
                            dtValores.DefaultView.RowFilter = "Valor = " + strIdValor
                            Dim dvValores As DataView = dtValores.DefaultView
                            If dvValores.Count > 0 Then
                                isSelectedValorPorDefecto = True
                                If strScriptOpcion <> "" Then
                                    Dim arStrRes As String()
                                    Dim strRes As String = ""
                                    Dim st As String

                                    arStrRes = strScriptOpcion.Split(";")
                                    For Each str As String In arStrRes
                                        st = str
                                        ' Same keep-and-rewrite test as the EdicionEnable branch,
                                        ' applied on read-only pages.
                                        If (str.ToLower.IndexOf("false") > 0 Or str.ToLower.IndexOf("this.checked") > 0) Then
                                            If str.ToLower.IndexOf("this.checked") > 0 Then
                                                st = str.ToLower.Replace("this.checked", "true")
                                            End If
                                            strRes = strRes + st.ToLower + ";"

                                        End If

                                    Next
                                    strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                                End If
                                htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                                conRespuesta = True
                            End If
                        End If

                End Select


                htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
                htmlTW.RenderEndTag()

                htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_l" + strIdValor)
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.InnerWriter.Write(strGlosa)
                If (tipo = HtmlGenEnum.SoloLectura) Then
                    htmlTW.InnerWriter.Write("&nbsp;<sub style=""font-size:9px"">" + strIdValor + "</sub>")
                End If
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.RenderEndTag()

                Dim dtControles As DataTable = objEtiqueta.ObtenerControles(strIdEtiqueta, strIdValor)
                dtControles.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvControles As DataView = dtControles.DefaultView
                If (dvControles.Count > 1) Then
                    ' V2 puts a line break before the spacer, so several nested controls start on
                    ' a new line under the label instead of beside it.
                    htmlTW.InnerWriter.Write("<br /><span style='margin-left:23px'></span>")
                End If
                For Each drv As DataRowView In dvControles
                    Dim IdControl As Integer = drv("IdControl")
                    Dim strAccion As String = drv("IdAccion").ToString()
                    Dim intLongitud As Integer = drv("Longitud")
                    Dim intDecimales As Integer = drv("Decimales")
                    Dim intObligatorio As Integer = drv("Obligatorio")
                    Dim intIdCombo As Integer = 0
                    Dim strComentario As String = ""
                    Dim strScriptCtrl As String = ""
                    Dim strValorPorDefecto As String = ""
                    Dim strLabel As String = ""

                    If (Not drv.Row.IsNull("Label")) Then
                        strLabel = drv("Label").ToString()
                    End If
                    If (Not drv.Row.IsNull("IdCombo")) Then
                        intIdCombo = drv("IdCombo")
                    End If
                    If (Not drv.Row.IsNull("Script")) Then
                        strScriptCtrl = drv("Script").ToString()
                    End If
                    If (Not drv.Row.IsNull("TextoCombo")) Then
                        strValorPorDefecto = drv("TextoCombo").ToString()
                    End If

                    If (tipo <> HtmlGenEnum.Registro) Then
                        Dim dvComentarios As DataView = dtValores.DefaultView
                        ' The lookup uses value and control together, so a comment is found only
                        ' among a ticked option's own saved rows.
                        dvComentarios.RowFilter = "Valor = " + strIdValor + " AND IdControl = " + IdControl.ToString()
                        If (dvComentarios.Count > 0) Then
                            strComentario = dvComentarios(0)("Comentario").ToString()
                        End If

                    End If

                    ' The ticked flag and comment go to each nested control. For an unticked
                    ' option the comment stays empty because no saved row matched.
                    htmlTW.Write(objHtmlGenOpciones.GetAccionRespuesta(strAccion, intIdCombo, strNemotecnico.ToUpper() + "_" + strIdValor, IdNemotecnico, strIdValor, _
                                                                         IdControl, strComentario, intLongitud, intDecimales, print, tipo, strScriptCtrl, strValorPorDefecto, IdIdioma, strLabel, isSelectedValorPorDefecto, intObligatorio))


                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen exclamation
                    htmlTW.WriteEncodedText("  ")
                    htmlTW.WriteEncodedText("  ")
                    ' Hidden alert icon per control, id td plus IdNemotecnico plus _e plus value
                    ' plus _ plus control number.
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_e" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()

                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen Warning
                    htmlTW.WriteEncodedText("  ")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_w" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/pending.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()
                    htmlTW.WriteEncodedText("  ")


                Next

                'end td
                htmlTW.RenderEndTag()
                ' Vertical rows close with the option and skip the column break.
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderEndTag()
                    Continue For
                End If
                ' Breaks the shared Horizontal row after every NumCol options, counted by 1-based
                ' position.
                If (NumCol > 1) Then
                    If ((dtOpcionesPregunta.Rows.IndexOf(row) + 1) Mod NumCol = 0) Then
                        htmlTW.RenderEndTag()
                        htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                    End If
                End If
            Next
            '''''' fin D Rows
            If (modo = OptionMode.Horizontal) Then
                ' Closes the last Horizontal row before the table.
                htmlTW.RenderEndTag()
            End If
            htmlTW.RenderEndTag()
            strRdb = sw.ToString()
        End If
        Return strRdb
    End Function


    ''' <summary>
    ''' Radio list rendered like GetListRadio, except that option text is rewritten by reemplazar
    ''' using dtPreguntas and a line break comes before the indent spacer of options with several
    ''' nested controls. The first saved Valor still checks one option, and only that option's
    ''' controls receive a comment and a True flag.
    ''' </summary>
    Public Function GetListRadioV2(ByVal dtPreguntas As DataTable, ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer _
                                 , ByRef strScript As String, ByRef conRespuesta As Boolean, ByVal IdIdioma As String, ByVal modo As OptionMode, ByVal NumCol As Integer) As String


        Dim strRdb As String = ""
        ' Options are read by IdPregunta alone. No rows means an empty result and no change to
        ' strScript or conRespuesta.
        Dim dtOpcionesPregunta = objEtiqueta.ObtenerOpcionesPregunta(IdPregunta)

        If dtOpcionesPregunta.Rows.Count > 0 Then
            Dim sw As New StringWriter()
            Dim htmlTW As New HtmlTextWriter(sw)

            Dim strType As String = "radio"

            Dim strClase As String = ""
            If (print) Then
                strClase = "body_textPrint"
            Else
                strClase = "body_text"
            End If

            Dim strValorRdb As String = ""
            Dim dtValores As DataTable = Nothing

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Border, "0")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Table)
            ' Shared group name for every radio of the question, upper-cased where it is applied.
            Dim strNemotecnicoRadio As String = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
            If (tipo <> HtmlGenEnum.Registro) Then
                'Trae el valor de la respuesta
                dtValores = objRespuesta.ObtenerRespuestaValor(IdCabecera, IdFormato, IdSeccion, IdPregunta)
                ' Only the first saved row is used. conRespuesta is set as soon as any row exists.
                If (dtValores.Rows.Count > 0) Then
                    strValorRdb = dtValores.Rows(0)("Valor").ToString()
                    conRespuesta = True
                End If
            End If

            If (modo = OptionMode.Horizontal) Then
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
            End If
            ' Each option yields one cell, laid out by modo and NumCol as in GetListRadio.
            For Each row As DataRow In dtOpcionesPregunta.Rows
                Dim strScriptOpcion As String = ""


                ' Per-option reload of the hidden-option scripts, narrowed by the filter below.
                ' Non-GUID ids make New Guid throw.
                Dim dtValoresOculto As DataTable = objEtiqueta.ObtenerOpcionesPreguntaOculta(New Guid(IdFormato), New Guid(IdSeccion), New Guid(IdPregunta))
                Dim strIdEtiqueta As String = row("IdEtiqueta").ToString()
                Dim strIdValor As String = row("IdValor").ToString()
                ' Option text goes through reemplazar before it is written, so ### and calculation
                ' expressions in it are replaced.
                Dim strGlosa As String = reemplazar(dtPreguntas, IdFormato, IdSeccion, IdPregunta, row("Glosa").ToString())
                dtValoresOculto.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvValoresOculto As DataView = dtValoresOculto.DefaultView
                If (Not dvValoresOculto.Count <= 0 AndAlso dvValoresOculto(0).Row.IsNull("Script") = False) Then
                    strScriptOpcion = dvValoresOculto(0)("Script")
                Else
                    ' The default radio call takes the question's IdNemotecnico and the value,
                    ' both unquoted.
                    strScriptOpcion = "radiobuttonactiva_txt(" + IdNemotecnico + ", " + strIdValor + ")"
                End If
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                End If
                'start td
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Td)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_" + strIdValor)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnicoRadio.ToUpper())
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strIdValor)

                ' Registro and EdicionEnable attach the script, SoloLectura cancels clicks, and
                ' other tipo values get no handler and are never checked.
                Select Case tipo
                    Case HtmlGenEnum.Registro
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                    Case HtmlGenEnum.EdicionEnable
                        htmlTW.AddAttribute("onClick", strScriptOpcion + ";")
                        If (strIdValor = strValorRdb) Then
                            ' This uses the same page-level replay as GetListRadio. Each part
                            ' with a later "false" is lower-cased and appended once.
                            If strScriptOpcion <> "" Then
                                Dim arStrRes As String()
                                Dim strRes As String = ""
                                arStrRes = strScriptOpcion.Split(";")
                                For Each st As String In arStrRes
                                    If (st.ToLower.IndexOf("false") > 0) Then
                                        strRes = strRes + st.ToLower + ";"
                                    End If
                                Next
                                strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                            End If
                            htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                        End If
                    Case HtmlGenEnum.SoloLectura
                        htmlTW.AddAttribute("onClick", "return false;")
                        ' Read-only pages still check and replay the saved option.
                        If (strIdValor = strValorRdb) Then
                            If strScriptOpcion <> "" Then
                                Dim arStrRes As String()
                                Dim strRes As String = ""
                                arStrRes = strScriptOpcion.Split(";")
                                For Each st As String In arStrRes
                                    If (st.ToLower.IndexOf("false") > 0) Then
                                        strRes = strRes + st.ToLower + ";"
                                    End If
                                Next
                                strScript = strScript + "<script language='javascript' type='text/javascript'>" + strRes + "</script>"
                            End If
                            ' Checked only when the value equals the first saved Valor as text.
                            htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                        End If
                End Select


                htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
                htmlTW.RenderEndTag()

                htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_l" + strIdValor)
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.InnerWriter.Write(strGlosa)
                If (tipo = HtmlGenEnum.SoloLectura) Then
                    htmlTW.InnerWriter.Write("&nbsp;<sub style=""font-size:9px"">" + strIdValor + "</sub>")
                End If
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.RenderEndTag()

                Dim dtControles As DataTable = objEtiqueta.ObtenerControles(strIdEtiqueta, strIdValor)
                dtControles.DefaultView.RowFilter = "IdValor = " + strIdValor
                Dim dvControles As DataView = dtControles.DefaultView
                If (dvControles.Count > 1) Then
                    ' The break moves several nested controls below the option text before
                    ' indenting them.
                    htmlTW.InnerWriter.Write("<br /><span style='margin-left:23px'></span>")
                End If
                For Each drv As DataRowView In dvControles
                    Dim IdControl As Integer = drv("IdControl")
                    Dim strAccion As String = drv("IdAccion").ToString()
                    Dim intLongitud As Integer = drv("Longitud")
                    Dim intDecimales As Integer = drv("Decimales")
                    Dim intObligatorio As Integer = drv("Obligatorio")
                    Dim intIdCombo As Integer = 0
                    Dim strComentario As String = ""
                    Dim strScriptCtrl As String = ""
                    Dim strValorPorDefecto As String = ""
                    Dim strLabel As String = ""
                    If (Not drv.Row.IsNull("Label")) Then
                        strLabel = drv("Label").ToString()
                    End If
                    If (Not drv.Row.IsNull("IdCombo")) Then
                        intIdCombo = drv("IdCombo")
                    End If
                    If (Not drv.Row.IsNull("Script")) Then
                        strScriptCtrl = drv("Script").ToString()
                    End If
                    If (Not drv.Row.IsNull("TextoCombo")) Then
                        strValorPorDefecto = drv("TextoCombo").ToString()
                    End If
                    If (tipo <> HtmlGenEnum.Registro) Then
                        Dim dvComentarios As DataView = dtValores.DefaultView
                        ' The filter is on IdControl alone, so the comment is the first saved row
                        ' for that control. It is used below only when this option is the saved
                        ' one.
                        dvComentarios.RowFilter = "IdControl = " + IdControl.ToString()
                        If (dvComentarios.Count > 0) Then
                            strComentario = dvComentarios(0)("Comentario").ToString()
                        End If
                    End If
                    ' Only the saved option's controls get the comment and a True flag; the rest
                    ' get an empty comment and False.
                    If (strIdValor = strValorRdb) Then
                        htmlTW.Write(objHtmlGenOpciones.GetAccionRespuesta(strAccion, intIdCombo, strNemotecnicoRadio.ToUpper() + "_" + strIdValor, IdNemotecnico, strIdValor, _
                                                                           IdControl, strComentario, intLongitud, intDecimales, print, tipo, strScriptCtrl, strValorPorDefecto, IdIdioma, strLabel, True, intObligatorio))
                    Else
                        htmlTW.Write(objHtmlGenOpciones.GetAccionRespuesta(strAccion, intIdCombo, strNemotecnicoRadio.ToUpper() + "_" + strIdValor, IdNemotecnico, strIdValor, _
                                                                           IdControl, "", intLongitud, intDecimales, print, tipo, strScriptCtrl, strValorPorDefecto, IdIdioma, strLabel, False, intObligatorio))

                    End If

                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen exclamation
                    htmlTW.WriteEncodedText("  ")
                    htmlTW.WriteEncodedText("  ")
                    ' Alert icon id adds the value and the control number, for example tdP12_e3_5.
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_e" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()

                    '///////////////////////////////////////////////////////////////////////////////
                    '// Imagen Warning
                    htmlTW.WriteEncodedText("  ")
                    ' Pending icon id uses _w in the same position, for example tdP12_w3_5.
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" & IdNemotecnico & "_w" & strIdValor & "_" & IdControl)
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/pending.png"))
                    htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                    htmlTW.RenderEndTag()
                    htmlTW.WriteEncodedText("  ")


                Next

                'end td
                htmlTW.RenderEndTag()
                ' Vertical rows close here and skip the column break.
                If (modo = OptionMode.Vertical) Then
                    htmlTW.RenderEndTag()
                    Continue For
                End If
                ' Same column break as GetListRadio, after every NumCol options by 1-based
                ' position.
                If (NumCol > 1) Then
                    If ((dtOpcionesPregunta.Rows.IndexOf(row) + 1) Mod NumCol = 0) Then
                        htmlTW.RenderEndTag()
                        htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
                    End If
                End If


            Next
            ' Closes the last Horizontal row before the table.
            If (modo = OptionMode.Horizontal) Then
                htmlTW.RenderEndTag()
            End If
            htmlTW.RenderEndTag()
            strRdb = sw.ToString()
        End If

        Return strRdb
    End Function

    ''' <summary>
    ''' Returns a district select, or in print mode a single blank 20-character text box with no
    ''' name or id. The list comes from ObtenerDistritos with a fixed code, or from
    ''' ObtenerDistritoLimaExcCallao when ExcCallao is True. The option whose CodigoUbigeo equals
    ''' the saved Valor is selected.
    ''' </summary>
    Public Function GetDistritosLima(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByRef conRespuesta As Boolean, ByVal Obligatorio As Integer _
                                    , ByVal ExcCallao As Boolean) As String

        Dim strType As String = "text"
        Dim strClase As String
        Dim strNemotecnico As String

        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        strNemotecnico = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")

        ' Print output is only an empty box. No saved answer is read, so conRespuesta is left
        ' unchanged.
        If (print) Then
            strClase = "textboxEntryPrint"

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "20")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "20")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Else
            Dim strValorPorDefecto As String = ""
            strClase = "selectEntry"
            ' Uses ObtenerRespuesta rather than ObtenerRespuestaValor, and only the first row's
            ' Valor matters.
            If (tipo <> HtmlGenEnum.Registro) Then
                Dim dtValores As DataTable = objRespuesta.ObtenerRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta)
                If (dtValores.Rows.Count > 0) Then
                    strValorPorDefecto = dtValores.Rows(0)("Valor").ToString()
                    conRespuesta = True
                End If
            End If

            Dim dtDistrito As DataTable = Nothing
            ' The code passed to ObtenerDistritos is fixed and does not come from any argument;
            ' ExcCallao only switches between the two list sources.
            If ExcCallao = False Then
                dtDistrito = objRespuesta.ObtenerDistritos("0011501")
            Else
                dtDistrito = objRespuesta.ObtenerDistritoLimaExcCallao
            End If

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_t")
            ' The name is strNemotecnico as built, without the ToUpper that the option-list
            ' methods apply, so it keeps the ids' letter case.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
            ' Browsers do not submit disabled controls, so a read-only page posts no value for
            ' this select.
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            ' The first option has an empty value, so an untouched select posts an empty string. A
            ' saved code that matches no row leaves this placeholder showing.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
            htmlTW.InnerWriter.Write("---------")
            htmlTW.RenderEndTag()

            For Each row As DataRow In dtDistrito.Rows
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, row("CodigoUbigeo").ToString())
                ' Selection compares codes as text, so leading zeros and spaces must match
                ' exactly.
                If (row("CodigoUbigeo").ToString() = strValorPorDefecto) Then
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
                htmlTW.InnerWriter.Write(row("DescripcionUbigeo").ToString())
                htmlTW.RenderEndTag()
            Next
            htmlTW.RenderEndTag()

        End If
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns labelled department, province and district fields: blank text boxes in print mode,
    ''' otherwise a department select filled from ObtenerDepartamentos and two empty selects.
    ''' Outside Registro the saved codes come from the Comentario column of rows with Valor 1 and
    ''' IdControl 0, 1 and 2. The department code selects an option here; the province and district
    ''' codes go back to the caller through CodProvincia and CodDistrito. conRespuesta is never set
    ''' by this method.
    ''' </summary>
    Public Function GetUbigeo(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByRef conRespuesta As Boolean, ByRef CodProvincia As String, ByRef CodDistrito As String) As String

        Dim strRdb As String = ""
        Dim strValorPorDefecto As String = ""
        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)
        Dim dtValores As DataTable = Nothing
        Dim strType As String = "text"
        Dim strClase As String
        Dim strSize As String = "50"
        Dim strMaxlength As String = "50"
        Dim strNemotecnico As String = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
        ' In print mode the three boxes share one name and differ only by the id suffixes _s1_0,
        ' _s1_1 and _s1_2, the same ids the selects use in the other branch.
        If (print) Then
            strClase = "textboxEntryPrint"

            'Departamento

            htmlTW.WriteBreak()
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
            htmlTW.InnerWriter.Write("Departamento:")
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_0")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, strSize)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, strMaxlength)
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()

            'Provincia
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
            htmlTW.InnerWriter.Write("Provincia:")
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_1")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, strSize)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, strMaxlength)
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()

            'Distrito

            htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
            htmlTW.InnerWriter.Write("Distrito:")
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_2")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, strSize)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, strMaxlength)
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Else
            strClase = "selectEntry"

            ' Saved codes are read only outside Registro. In Registro the department select starts
            ' at its placeholder, and CodProvincia and CodDistrito keep the caller's values.
            If (tipo <> HtmlGenEnum.Registro) Then
                ' One view of the saved rows is refiltered three times. Each RowFilter assignment
                ' replaces the previous one, so every read must follow its own assignment.
                dtValores = objRespuesta.ObtenerRespuestaValor(IdCabecera, IdFormato, IdSeccion, IdPregunta)
                Dim dvValor As DataView = dtValores.DefaultView
                ' The department row is Valor 1 with IdControl 0; its Comentario, not its Valor,
                ' carries the code.
                dvValor.RowFilter = "Valor = 1 AND IdControl = 0"
                If dvValor.Count > 0 Then
                    strValorPorDefecto = dvValor(0)("Comentario").ToString()
                End If

                dvValor.RowFilter = "Valor = 1 AND IdControl = 1"
                If dvValor.Count > 0 Then
                    ' CodProvincia and CodDistrito are assigned only when a matching row exists;
                    ' otherwise they keep whatever the caller passed in.
                    CodProvincia = dvValor(0)("Comentario").ToString()
                End If

                dvValor.RowFilter = "Valor = 1 AND IdControl = 2"
                If dvValor.Count > 0 Then
                    CodDistrito = dvValor(0)("Comentario").ToString()
                End If

            End If

            htmlTW.WriteBreak()
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
            htmlTW.InnerWriter.Write("Seleccione el departamento:")
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()

            ' Only the department list is loaded here; the province and district selects are
            ' written with no options.
            Dim dtDepartamento As DataTable = objRespuesta.ObtenerDepartamentos()

            'Departamento
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_0")
            ' Each select gets its own name, strNemotecnico plus _1_0, _1_1 or _1_2. In print
            ' mode, by contrast, one name is shared.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico + "_1_0")
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            ' Changing the department only reveals the province loader div by id, for example
            ' tdP12_s1_1_loader. This markup attaches nothing else to the change.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Onchange, "document.getElementById('td" + IdNemotecnico + "_s1_1_loader').style.display='inline';")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
            htmlTW.InnerWriter.Write("---------")
            htmlTW.RenderEndTag()

            For Each row As DataRow In dtDepartamento.Rows
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, row("CodigoUbigeo").ToString())
                ' The department whose CodigoUbigeo equals the saved Comentario text is marked
                ' selected.
                If (row("CodigoUbigeo").ToString() = strValorPorDefecto) Then
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
                htmlTW.InnerWriter.Write(row("DescripcionUbigeo").ToString())
                htmlTW.RenderEndTag()
            Next
            ' Closes the department select after the placeholder and all department options.
            htmlTW.RenderEndTag()

            'Provincia
            htmlTW.WriteBreak()
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
            htmlTW.InnerWriter.Write("Seleccione la provincia:")
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_1")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico + "_1_1")
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            ' Changing the province reveals the district loader, for example tdP12_s1_2_loader for
            ' IdNemotecnico P12.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Onchange, "document.getElementById('td" + IdNemotecnico + "_s1_2_loader').style.display='inline';")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            ' The province select is closed at once, so it has no options in this output.
            htmlTW.RenderEndTag()
            htmlTW.WriteEncodedText("  ")
            '///////////////////////////////////////////////////////////////////////////////
            '// Imagen de Loader
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
            ' The province loader div starts hidden; the department select's onchange shows it by
            ' this id.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_1_loader")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Div)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/indicator.gif"))
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
            htmlTW.RenderEndTag()
            htmlTW.RenderEndTag()

            'Distrito
            htmlTW.WriteBreak()
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
            htmlTW.InnerWriter.Write("Seleccione el distrito:")
            htmlTW.RenderEndTag()
            htmlTW.WriteBreak()
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_2")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico + "_1_2")
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            ' The district select is also empty here and has no onchange of its own.
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)
            htmlTW.RenderEndTag()
            '///////////////////////////////////////////////////////////////////////////////
            '// Imagen de Loader
            htmlTW.WriteEncodedText("  ")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
            ' The district loader div starts hidden and is shown by the province select's
            ' onchange.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_s1_2_loader")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Div)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/indicator.gif"))
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
            htmlTW.RenderEndTag()
            htmlTW.RenderEndTag()

        End If
        strRdb = sw.ToString()
        Return strRdb
    End Function

    ''' <summary>
    ''' Returns the entries of parameter list IdCombo in language IdIdioma. Print mode gives unnamed
    ''' radio buttons with their descriptions; otherwise a select is written, with the option
    ''' matching the saved Valor selected. A missing IdCombo raises ArgumentException before any
    ''' lookup or markup.
    ''' </summary>
    Public Function GetCombo(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByRef conRespuesta As Boolean, ByVal Obligatorio As Integer _
                             , ByVal IdCombo As Integer?, ByVal IdIdioma As String) As String

        ' The check comes first, so a Nothing IdCombo fails before anything is fetched or written.
        If Not IdCombo.HasValue Then
            Throw New ArgumentException("IdCombo no puede ser nulo", "IdCombo")
        End If

        Dim strTypeRadio As String = "radio"
        Dim strClase As String
        Dim strNemotecnicoCombo As String = ""

        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        strNemotecnicoCombo = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")

        If (print) Then
            strClase = "textboxEntryPrint"

            ' Print mode loads the same parameter rows but ignores any saved answer.
            Dim dtCombo As DataTable = objRespuesta.ObtenerParametrosIdioma(IdCombo, IdIdioma)
            ' Print radios have no name, id or checked state, so none is grouped with another or
            ' preselected.
            For Each row As DataRow In dtCombo.Rows
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strTypeRadio)
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
                htmlTW.RenderEndTag()
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.InnerWriter.Write(row("DescripcionParametro").ToString())
                htmlTW.InnerWriter.Write("&nbsp;")
                htmlTW.RenderEndTag()
            Next

        Else

            Dim strValorPorDefecto As String = ""
            strClase = "selectEntry"
            If (tipo <> HtmlGenEnum.Registro) Then
                ' The saved Valor is compared with CodigoCombo as text to pick the selected
                ' option.
                Dim dtValores As DataTable = objRespuesta.ObtenerRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta)
                If (dtValores.Rows.Count > 0) Then
                    strValorPorDefecto = dtValores.Rows(0)("Valor").ToString()
                    conRespuesta = True
                End If
            End If

            Dim dtCombo As DataTable = objRespuesta.ObtenerParametrosIdioma(IdCombo, IdIdioma)

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_t")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnicoCombo)
            ' Read-only pages disable the select, and browsers do not post disabled controls.
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            ' Empty-valued placeholder first; it is what shows when no code matches.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
            htmlTW.InnerWriter.Write("---------")
            htmlTW.RenderEndTag()

            For Each row As DataRow In dtCombo.Rows
                ' Each option posts CodigoCombo and shows DescripcionParametro.
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, row("CodigoCombo").ToString())
                If (row("CodigoCombo").ToString() = strValorPorDefecto) Then
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
                htmlTW.InnerWriter.Write(row("DescripcionParametro").ToString())
                htmlTW.RenderEndTag()
            Next
            htmlTW.RenderEndTag()

            ' Obligatorio equal to 1 adds a hidden alert icon with id suffix _txt; any other value
            ' adds nothing.
            If Obligatorio = 1 Then
                '///////////////////////////////////////////////////////////////////////////////
                '// Imagen exclamation

                htmlTW.WriteEncodedText("  ")
                htmlTW.AddAttribute("id", "td" + IdNemotecnico + "_txt")
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                htmlTW.RenderEndTag()
                '///////////////////////////////////////////////////////////////////////////////
            End If

        End If
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns a two-row table of radio buttons with values 1 and 2, labelled by IdIdioma codes 01,
    ''' 02 or 03; any other code leaves both labels empty. Outside Registro the first saved Valor is
    ''' compared with each radio's number to check one of them, and conRespuesta is set when a saved
    ''' row exists.
    ''' </summary>
    Public Function GetGenero(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer _
                             , ByRef strScript As String, ByRef conRespuesta As Boolean, ByVal IdIdioma As String) As String

        Dim strRdb As String = ""
        Dim strValorRdb As String = ""
        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)
        Dim strType As String = "radio"
        Dim strClase As String = "body_text"
        Dim strNemotecnico As String = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
        Dim dtValores As DataTable = Nothing

        htmlTW.AddAttribute(HtmlTextWriterAttribute.Border, "0")
        ' Each of the two radios gets its own row, so the layout is always vertical; this method
        ' has no modo or NumCol.
        htmlTW.RenderBeginTag(HtmlTextWriterTag.Table)

        If (tipo <> HtmlGenEnum.Registro) Then
            'Trae el valor de la respuesta
            dtValores = objRespuesta.ObtenerRespuestaValor(IdCabecera, IdFormato, IdSeccion, IdPregunta)
            If (dtValores.Rows.Count > 0) Then
                strValorRdb = dtValores.Rows(0)("Valor").ToString()
                conRespuesta = True
            End If
        End If

        ' strGenero keeps its value across iterations. With an unknown IdIdioma it never leaves
        ' the empty string.
        Dim strGenero As String = ""

        ' i serves both as the loop counter and as the radio's value, 1 then 2.
        For i As Integer = 1 To 2
            Select Case i
                Case 1
                    Select Case IdIdioma
                        Case "01" : strGenero = "Masculino"
                        Case "02" : strGenero = "Male"
                        Case "03" : strGenero = "Homem"
                    End Select

                Case 2
                    Select Case IdIdioma
                        Case "01" : strGenero = "Femenino"
                        Case "02" : strGenero = "Female"
                        Case "03" : strGenero = "Mulher"
                    End Select

            End Select
            'start tr
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Tr)
            'start td
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Td)
            ' Ids are td plus IdNemotecnico plus _1 or _2 for the inputs, and _l1 or _l2 for the
            ' labels.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_" + i.ToString())
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico.ToUpper())
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString())

            ' Registro adds nothing. SoloLectura cancels clicks. EdicionDisable disables both
            ' radios, which browsers then leave out of the post.
            Select Case tipo
                Case HtmlGenEnum.SoloLectura
                    htmlTW.AddAttribute("onClick", "return false;")
                    ' AndAlso tests for an empty string first, so an empty saved value is never
                    ' converted. The comparison converts strValorRdb to a number, so "1" and "01"
                    ' both check radio 1, and a non-numeric saved value raises
                    ' InvalidCastException.
                    If (strValorRdb <> "" AndAlso i = strValorRdb) Then
                        htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                    End If

                Case HtmlGenEnum.EdicionEnable
                    If (strValorRdb <> "" AndAlso i = strValorRdb) Then
                        htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                    End If

                ' EdicionDisable has its own branch here, while the option-list methods give it no
                ' handler and no check.
                Case HtmlGenEnum.EdicionDisable
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                    If (strValorRdb <> "" AndAlso i = strValorRdb) Then
                        htmlTW.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                    End If
            End Select
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_l" + i.ToString())
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Label)
            htmlTW.InnerWriter.Write("&nbsp;")
            htmlTW.InnerWriter.Write(strGenero)
            htmlTW.InnerWriter.Write("&nbsp;")
            htmlTW.RenderEndTag()
            'end td
            htmlTW.RenderEndTag()

            'end tr
            htmlTW.RenderEndTag()
        Next
        htmlTW.RenderEndTag()
        strRdb = sw.ToString()
        Return strRdb
    End Function

    ''' <summary>
    ''' Returns a date entry: a hidden text input holding the whole date, plus year, month and day
    ''' selects whose onchange calls copy their part into it. Print mode gives three blank boxes
    ''' instead. Outside Registro the saved Valor fills the hidden input; in EdicionEnable and
    ''' SoloLectura it also selects the matching year, month and day. Hidden icons follow, with ids
    ''' ending _dat (only when Obligatorio is 1), _e and _w.
    ''' </summary>
    Public Function GetDateTime(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByVal RestarAños As Integer, ByRef conRespuesta As Boolean, ByVal Obligatorio As Integer) As String

        Dim strType As String = "text"
        Dim strClase As String
        Dim strClaselistas As String
        Dim strNemotecnico As String
        Dim strSize As String = "10"
        Dim strMaxlength As String = "10"
        Dim strScriptDia As String
        Dim strScriptMes As String
        Dim strScriptAño As String

        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        strNemotecnico = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
        ' Print boxes are sized 2, 2 and 4 characters, with no names or ids, and no saved value is
        ' read.
        If (print) Then
            strClase = "textboxEntryPrint"

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "2")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "2")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
            ' Write puts the separator between the boxes as plain text.
            htmlTW.Write(" / ")

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "2")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "2")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
            htmlTW.Write(" / ")

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "4")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "4")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Else
            Dim strValorPorDefecto As String = ""
            strClase = "selectEntry"
            strClaselistas = "textboxEntry"
            ' The hidden input's attributes build up across the following If, including its value,
            ' and are all written when the input is rendered after the display style.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClaselistas)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, strSize)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, strMaxlength)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_t")
            ' readonly, together with the display:none added below, keeps users from typing into
            ' this input.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
            If (tipo <> HtmlGenEnum.Registro) Then
                Dim dtValores As DataTable = objRespuesta.ObtenerRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta)
                If (dtValores.Rows.Count > 0) Then
                    ' The saved value becomes the hidden input's value and, split on /, drives
                    ' which options are selected.
                    strValorPorDefecto = dtValores.Rows(0)("Valor").ToString()
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strValorPorDefecto)
                    conRespuesta = True
                Else
                    ' Without a saved answer, the placeholder dd/mm/aaaa is the value and
                    ' strValorPorDefecto stays empty, so no option is selected below.
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "dd/mm/aaaa")
                End If
            Else
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "dd/mm/aaaa")
            End If
            htmlTW.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()

            ' For a saved value in the dd/mm/yyyy form, arrayDMA(0) is the day, (1) the month and
            ' (2) the year. In EdicionEnable and SoloLectura a non-empty saved value must have at
            ' least three parts because position 2 is read. An empty value is never indexed,
            ' because the OrElse test stops before it.
            Dim arrayDMA As String() = strValorPorDefecto.Split("/")

            '''''''''''''''''''
            'cargando lista de years
            '''''''''''''''''''

            strScriptAño = "copyYear(this, 'td" + IdNemotecnico + "_t')"

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            ' Select ids and names are year_, month_ and day_ followed by IdNemotecnico, without
            ' the td prefix used elsewhere.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "year_" + IdNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, "year_" + IdNemotecnico)
            ' copyYear gets the select and the hidden input's id, for example copyYear(this,
            ' 'tdP12_t').
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Onchange, strScriptAño)

            ' Disabled selects are not posted, but the hidden input is not disabled and still
            ' carries the saved date.
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            ' The aaaa option comes first and shows when no year is selected.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "aaaa")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
            htmlTW.InnerWriter.Write("aaaa")
            htmlTW.RenderEndTag()

            Dim intYear As Integer
            Dim iniAño As Integer

            ' RestarAños 0 starts at the current year. Otherwise the list starts RestarAños
            ' years before the current year; 18 leaves out the most recent 18 years. The list
            ' always runs down to 1930. A start year below 1930 gives only the "aaaa" option.
            If RestarAños = 0 Then
                iniAño = DateTime.Now.Year
            Else
                iniAño = DateTime.Now.Year - RestarAños
            End If
            For intYear = iniAño To 1930 Step -1

                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, intYear.ToString)
                ' Selection applies only in EdicionEnable and SoloLectura. EdicionDisable shows
                ' the placeholders while the hidden input still holds the saved date.
                If tipo = HtmlGenEnum.EdicionEnable Or tipo = HtmlGenEnum.SoloLectura Then
                    ' A year is selected when its text equals the third part of the saved value. A
                    ' saved year outside the listed range leaves aaaa showing.
                    If Not (strValorPorDefecto = "" OrElse intYear.ToString <> arrayDMA(2)) Then
                        htmlTW.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                    End If
                End If
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
                htmlTW.InnerWriter.Write(intYear.ToString)
                htmlTW.RenderEndTag()
            Next

            htmlTW.RenderEndTag()

            ' A single encoded space separates the year and month selects, and another separates
            ' month and day.
            htmlTW.WriteEncodedText(" ")

            '''''''''''''
            'cargando meses
            ''''''''''''

            Dim months, strMonthValue As String
            Dim intMonths As Integer

            ' copyMonth and copyDay follow the copyYear pattern, each given its select and the
            ' hidden input's id.
            strScriptMes = "copyMonth(this, 'td" + IdNemotecnico + "_t')"

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "month_" + IdNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, "month_" + IdNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Onchange, strScriptMes)

            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "mm")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
            htmlTW.InnerWriter.Write("mm")
            htmlTW.RenderEndTag()

            ' Values are zero-padded to two digits, 01 to 12, and the visible option text is that
            ' same number.
            For intMonths = 1 To 12
                If intMonths < 10 Then
                    strMonthValue = "0" + intMonths.ToString
                Else
                    strMonthValue = intMonths.ToString
                End If

                Select Case strMonthValue
                    Case "01" : months = "Enero"
                    Case "02" : months = "Febrero"
                    Case "03" : months = "Marzo"
                    Case "04" : months = "Abril"
                    Case "05" : months = "Mayo"
                    Case "06" : months = "Junio"
                    Case "07" : months = "Julio"
                    Case "08" : months = "Agosto"
                    Case "09" : months = "Setiembre"
                    Case "10" : months = "Octubre"
                    Case "11" : months = "Noviembre"
                    Case "12" : months = "Diciembre"
                    Case Else : months = ""
                End Select

                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strMonthValue)
                If tipo = HtmlGenEnum.EdicionEnable Or tipo = HtmlGenEnum.SoloLectura Then
                    ' Months are matched on their two-digit text, so a saved month of 3 without a
                    ' leading zero selects nothing.
                    If Not (strValorPorDefecto = "" OrElse strMonthValue <> arrayDMA(1)) Then
                        htmlTW.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                    End If
                End If

                htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
                htmlTW.InnerWriter.Write(strMonthValue)
                htmlTW.RenderEndTag()

            Next

            htmlTW.RenderEndTag()

            htmlTW.WriteEncodedText(" ")


            '''''''''''
            'cargando dias
            '''''''''''

            Dim strDayValue As String
            Dim intDay As Integer

            strScriptDia = "copyDay(this, 'td" + IdNemotecnico + "_t')"

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "day_" + IdNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, "day_" + IdNemotecnico)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Onchange, strScriptDia)

            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "dd")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
            htmlTW.InnerWriter.Write("dd")
            htmlTW.RenderEndTag()

            ' Days always run from 01 to 31 whatever the month; nothing here checks that the
            ' chosen date exists.
            For intDay = 1 To 31
                If intDay < 10 Then
                    strDayValue = "0" + intDay.ToString
                Else
                    strDayValue = intDay.ToString
                End If

                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strDayValue)
                If tipo = HtmlGenEnum.EdicionEnable Or tipo = HtmlGenEnum.SoloLectura Then
                    ' Same exact text match, on the first part of the saved value.
                    If Not (strValorPorDefecto = "" OrElse strDayValue <> arrayDMA(0)) Then
                        htmlTW.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                    End If
                End If
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
                htmlTW.InnerWriter.Write(strDayValue)
                htmlTW.RenderEndTag()

            Next
            htmlTW.RenderEndTag()

            '/////////////////
            'imagen exclamation
            ''''''''''''''''

            If Obligatorio = 1 Then
                ' The _dat alert icon exists only for required dates; the _e and _w icons below
                ' are always written.
                htmlTW.WriteEncodedText("  ")
                htmlTW.AddAttribute("id", "td" + IdNemotecnico + "_dat")
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
                htmlTW.RenderEndTag()
            End If

            ' Hidden alert icon _e and pending icon _w for the date as a whole, shown by id from
            ' client code.
            htmlTW.WriteEncodedText("  ")
            htmlTW.AddAttribute("id", "td" + IdNemotecnico + "_e")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
            htmlTW.RenderEndTag()

            htmlTW.WriteEncodedText("  ")
            htmlTW.AddAttribute("id", "td" + IdNemotecnico + "_w")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/pending.png"))
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
            htmlTW.RenderEndTag()
        End If
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns one text input limited by client handlers to numbers with Decimales decimal places,
    ''' followed by hidden icons. Outside Registro the first saved Valor becomes its value (setting
    ''' conRespuesta when found), and SoloLectura makes it readonly; in Registro it has no value
    ''' attribute.
    ''' </summary>
    Public Function GetNumerico(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal Tamaño As Integer, ByVal LongitudMaxima As Integer, ByVal Decimales As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByRef conRespuesta As Boolean, ByVal Obligatorio As Integer, ByVal allowZero As Integer) As String

        Dim strType As String = "text"
        Dim strNemotecnico As String
        Dim strClase As String

        If (print) Then
            strClase = "textboxEntryPrint"
        Else
            strClase = "selectEntryNumero"
        End If

        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        strNemotecnico = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
        ' controla que el numero a ingresar sean solo numericos
        Dim strOnKeyPress As String = "return blockNonNumbers(this, event, true, false);"
        ' activa para que pueda ingresar decimales
        Dim strOnKeyUp As String = "extractNumber(this," & Decimales & ",false);"

        ' si nada es insertado en la caja de numero, debe escribir 0
        Dim strOnBlur As String = "extractNumber(this," & Decimales & ",false);parse(this," & allowZero & ");"

        ' Decimales and allowZero are inserted as numbers into the handlers. Example: Decimales 2
        ' and allowZero 1 give the blur handler extractNumber(this,2,false);parse(this,1);.
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_t")
        ' Tamaño sets the visible width; LongitudMaxima sets the typing limit the browser
        ' enforces.
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, Tamaño.ToString())
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, LongitudMaxima.ToString())
        htmlTW.AddAttribute("onkeypress", strOnKeyPress)
        htmlTW.AddAttribute("onkeyup", strOnKeyUp)
        htmlTW.AddAttribute("onblur", strOnBlur)

        ' Print mode still reads and shows the saved value; only the class differs.
        If (tipo <> HtmlGenEnum.Registro) Then
            Dim strValorPorDefecto As String = ""
            Dim dtValores As DataTable = objRespuesta.ObtenerRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta)
            If (dtValores.Rows.Count > 0) Then
                strValorPorDefecto = dtValores.Rows(0)("Valor").ToString()
                conRespuesta = True
            End If
            ' Outside Registro the value attribute is always added, empty when no row was found.
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strValorPorDefecto)
            If (tipo = HtmlGenEnum.SoloLectura) Then
                ' readonly keeps the value in the form post, unlike disabled.
                htmlTW.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
            End If
        End If

        htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
        htmlTW.RenderEndTag()

        ' The _txt alert icon is added only when Obligatorio is 1; the _e and _w icons always
        ' follow.
        If Obligatorio = 1 Then
            '///////////////////////////////////////////////////////////////////////////////
            '// Imagen Exclamation
            htmlTW.WriteEncodedText("  ")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_txt")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
            htmlTW.RenderEndTag()
            '///////////////////////////////////////////////////////////////////////////////
        End If


        '///////////////////////////////////////////////////////////////////////////////
        '// Imagen exclamation
        htmlTW.WriteEncodedText("  ")
        ' Always-present hidden alert icon with suffix _e, followed by the pending icon with _w.
        htmlTW.AddAttribute("id", "td" + IdNemotecnico + "_e")
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
        htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
        htmlTW.RenderEndTag()


        '///////////////////////////////////////////////////////////////////////////////
        '// Imagen Warning
        htmlTW.WriteEncodedText("  ")
        htmlTW.AddAttribute("id", "td" + IdNemotecnico + "_w")
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/pending.png"))
        htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
        htmlTW.RenderEndTag()

        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns one text input, optionally showing the placeholder text ValorPorDefecto, which is
    ''' cleared on focus and restored on blur when the box is left empty. It is the only method here
    ''' that can read a saved answer in Registro, which it does whenever ValorPorDefecto is not
    ''' empty.
    ''' </summary>
    Public Function GetComentario(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal Tamaño As Integer, ByVal LongitudMaxima As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByRef conRespuesta As Boolean, ByVal Obligatorio As Integer, ByVal ValorPorDefecto As String) As String

        Dim strType As String = "text"
        Dim strNemotecnico As String
        Dim strClase As String

        If (print) Then
            strClase = "textboxEntryPrint"
        Else
            strClase = "selectEntryTexto"
        End If

        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        strNemotecnico = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")

        htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_t")
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, Tamaño.ToString())
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, LongitudMaxima.ToString())

        ' Or evaluates both sides; either a non-Registro tipo or a non-empty ValorPorDefecto
        ' brings in the saved answer and the attributes below. In Registro with no default, the
        ' input gets no value, readonly or disabled attribute.
        If tipo <> HtmlGenEnum.Registro Or ValorPorDefecto <> "" Then
            Dim strValorPorDefecto As String = ""
            Dim dtValores As DataTable = objRespuesta.ObtenerRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta)
            If (dtValores.Rows.Count > 0) Then
                strValorPorDefecto = dtValores.Rows(0)("Valor").ToString()
                conRespuesta = True
            End If

            ' conRespuesta is the ByRef flag, so a True passed in by the caller also takes this
            ' branch, with an empty value when no row was found.
            If conRespuesta Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, strValorPorDefecto)
            Else
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, ValorPorDefecto)
                ' ValorPorDefecto is placed inside single quotes in both handlers. Example: Otro
                ' gives onFocus if(this.value == 'Otro') {this.value = '';} and an onBlur that
                ' puts Otro back into an empty box.
                htmlTW.AddAttribute("onFocus", "if(this.value == '" + ValorPorDefecto + "') {this.value = '';}")
                htmlTW.AddAttribute("onBlur", "if (this.value == '') {this.value = '" + ValorPorDefecto + "';}")
            End If

            ' SoloLectura only makes the box readonly, so its value is still posted.
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
            End If

            ' EdicionDisable disables the box, which browsers leave out of the post.
            If tipo = HtmlGenEnum.EdicionDisable Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
        End If

        htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)

        htmlTW.RenderEndTag()

        ' Required comments get a hidden alert icon with id suffix _txt.
        If Obligatorio = 1 Then
            '///////////////////////////////////////////////////////////////////////////////
            '//Obligatoriedad Exclamation
            htmlTW.WriteEncodedText("  ")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_txt")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
            htmlTW.RenderEndTag()
            '///////////////////////////////////////////////////////////////////////////////
        End If

        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns a textarea of NumFilas rows whose key handlers call limitText with LongitudMaxima,
    ''' followed by a hidden _txt alert icon when Obligatorio is 1. Outside Registro the first saved
    ''' Valor becomes its content, and conRespuesta is set when a row exists.
    ''' </summary>
    Public Function GetTextoLibre(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal NumFilas As Integer, ByVal LongitudMaxima As Integer, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByRef conRespuesta As Boolean, ByVal Obligatorio As Integer) As String

        Dim strNemotecnico As String
        Dim strClase As String
        Dim strOnKeyDown As String
        Dim strOnKeyUp As String

        If (print) Then
            strClase = "textoLibrePrint"
        Else
            strClase = "textoLibre"
        End If

        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        strNemotecnico = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")
        ' LongitudMaxima is passed inside quotes, so limitText receives a string, for example
        ' limitText(this, '500');.
        strOnKeyDown = "limitText(this, '" + LongitudMaxima.ToString() + "');"
        strOnKeyUp = "limitText(this, '" + LongitudMaxima.ToString() + "');"

        htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_t")
        htmlTW.AddAttribute(HtmlTextWriterAttribute.Rows, NumFilas.ToString())
        ' The same limitText call runs on both key up and key down.
        htmlTW.AddAttribute("onKeyUp", strOnKeyUp)
        htmlTW.AddAttribute("onKeyDown", strOnKeyDown)
        ' readonly has to be queued before the tag opens, like every other attribute of the
        ' textarea.
        If (tipo = HtmlGenEnum.SoloLectura) Then
            htmlTW.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly")
        End If
        htmlTW.RenderBeginTag(HtmlTextWriterTag.Textarea)

        ' The content must be written between the textarea's begin and end tags. WriteEncodedText
        ' escapes it, so saved markup appears as text.
        If (tipo <> HtmlGenEnum.Registro) Then
            Dim strValorPorDefecto As String = ""
            Dim dtValores As DataTable = objRespuesta.ObtenerRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta)
            If (dtValores.Rows.Count > 0) Then
                strValorPorDefecto = dtValores.Rows(0)("Valor").ToString()
                conRespuesta = True
            End If
            ' An empty string is written when no row exists, leaving the textarea empty.
            htmlTW.WriteEncodedText(strValorPorDefecto)
        End If


        htmlTW.RenderEndTag()

        ' Hidden _txt alert icon, only for required fields.
        If Obligatorio = 1 Then
            '///////////////////////////////////////////////////////////////////////////////
            '// Imagen exclamation
            htmlTW.WriteEncodedText("  ")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_txt")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Style, "display:none")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Src, VirtualPathUtility.ToAbsolute("~/images/alert.png"))
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Img)
            htmlTW.RenderEndTag()
            '///////////////////////////////////////////////////////////////////////////////
        End If

        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns a select of free IDs for CodigoLocal and CodigoProyecto, posting the Id column and
    ''' showing the PTID column, with the saved Id selected. Print mode gives a blank 20-character
    ''' box instead.
    ''' </summary>
    Public Function GetListPITLibres(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdNemotecnico As String, ByVal print As Boolean, ByVal tipo As HtmlGenEnum, ByVal IdCabecera As Integer, ByVal CodigoLocal As Integer, ByVal CodigoProyecto As Integer, ByRef conRespuesta As Boolean, ByVal Obligatorio As Integer) As String


        Dim strType As String = "text"
        Dim strClase As String
        Dim strNemotecnico As String

        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        strNemotecnico = "V" + IdFormato.Replace("-", "_") + IdSeccion.Replace("-", "_") + IdPregunta.Replace("-", "_")

        ' Print output is an empty box with no name or id, and no saved answer is read.
        If (print) Then
            strClase = "textboxEntryPrint"

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, strType)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "20")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "20")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Else
            Dim strValorPorDefecto As String = ""
            strClase = "selectEntry"
            If (tipo <> HtmlGenEnum.Registro) Then
                Dim dtValores As DataTable = objRespuesta.ObtenerRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta)
                If (dtValores.Rows.Count > 0) Then
                    strValorPorDefecto = dtValores.Rows(0)("Valor").ToString()
                    conRespuesta = True
                End If
            End If

            ' The list is loaded for the given local and project codes on every call. A saved Id
            ' missing from it leaves the empty placeholder showing.
            Dim dtPTIDs As DataTable = objRespuesta.GetListarIdsLibres(CodigoLocal, CodigoProyecto)

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, strClase)
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Id, "td" + IdNemotecnico + "_t")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Name, strNemotecnico)
            If (tipo = HtmlGenEnum.SoloLectura) Then
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            End If
            ' Read-only pages disable the select, so browsers do not post it.
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Select)

            htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, "")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
            htmlTW.InnerWriter.Write("---------")
            htmlTW.RenderEndTag()

            For Each row As DataRow In dtPTIDs.Rows
                htmlTW.AddAttribute(HtmlTextWriterAttribute.Value, row("Id").ToString())
                ' Matching uses the Id text, while the visible text is PTID.
                If (row("Id").ToString() = strValorPorDefecto) Then
                    htmlTW.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                End If
                htmlTW.RenderBeginTag(HtmlTextWriterTag.Option)
                htmlTW.InnerWriter.Write(row("PTID").ToString())
                htmlTW.RenderEndTag()
            Next
            htmlTW.RenderEndTag()

        End If
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns a row of one-character text boxes with no names or ids; browsers do not submit
    ''' unnamed inputs with a form.
    ''' </summary>
    Public Function getPTID() As String
        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        ' 0 To 11 is inclusive, so the loop produces 12 boxes.
        For i As Integer = 0 To 11
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, "textboxPTID")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "1")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "1")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Next
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Returns three pairs of one-character boxes separated by " / ", six boxes in all, unnamed
    ''' like those of getPTID.
    ''' </summary>
    Public Function getFechaVisita() As String
        Dim sw As New StringWriter()
        Dim htmlTW As New HtmlTextWriter(sw)

        For i As Integer = 0 To 1
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, "textboxPTID")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "1")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "1")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Next

        ' Each " / " is plain text between two pairs of boxes.
        htmlTW.Write(" / ")

        For i As Integer = 0 To 1
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, "textboxPTID")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "1")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "1")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Next

        htmlTW.Write(" / ")

        For i As Integer = 0 To 1
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Class, "textboxPTID")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Size, "1")
            htmlTW.AddAttribute(HtmlTextWriterAttribute.Maxlength, "1")
            htmlTW.RenderBeginTag(HtmlTextWriterTag.Input)
            htmlTW.RenderEndTag()
        Next
        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Rewrites option text. First, every ### becomes the date three months before the current
    ''' time, in the current culture's short date format. Then each calculation expression defined
    ''' for the question is replaced everywhere in the text by what reemplazarEnCalculo builds from
    ''' it. Expressions are applied in the order ObtenerCalculo returns them, and each works on the
    ''' result of the previous one.
    ''' </summary>
    Private Function reemplazar(ByVal dtPreguntas As DataTable, ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal html As String) As String
        ' AddMonths keeps the day of the month when possible and otherwise uses the last day of
        ' the target month.
        html = html.Replace("###", DateTime.Now.AddMonths(-3).ToShortDateString)
        ' Calculation rows are fetched on each call for this format, section and question.
        Dim dt As DataTable = Me.objFormato.ObtenerCalculo(IdFormato, IdSeccion, IdPregunta)
        Dim resultado As String

        ' With no calculation rows, only the ### replacement is applied.
        For i As Integer = 0 To dt.Rows.Count - 1
            Dim expresion As String = dt.Rows(i)("ExpresionCalculo").ToString()
            ' The row's IdOrden is passed on so that only the questions listed for this expression
            ' are used.
            resultado = Me.reemplazarEnCalculo(dtPreguntas, expresion, IdFormato, IdSeccion, IdPregunta, dt.Rows(i)("IdOrden"))

            ' String.Replace swaps every occurrence of the expression text, matched
            ' case-sensitively.
            html = html.Replace(expresion, resultado)
        Next

        Return html
    End Function

    ''' <summary>
    ''' Turns one calculation expression into question references. For each referenced question row,
    ''' every occurrence of its IdNemotecnico becomes " _____p.#N" followed by ".V" when IdValorP is
    ''' set, where N is the question number. Rows are applied in order to the running text.
    ''' </summary>
    Private Function reemplazarEnCalculo(ByVal dtPreguntas As DataTable, ByVal expresion As String, ByVal idFormato As String, ByVal idSeccion As String, ByVal idPregunta As String, ByVal IdOrden As Integer) As String
        ' Declared once for the whole loop and starting at 0.
        Dim Nro_Pregunta As Integer
        ' The referenced questions for one expression, chosen by IdOrden as well as the three ids.
        Dim dt As DataTable = Me.objFormato.ListarPreguntasCalculo(idFormato, idSeccion, idPregunta, IdOrden)
        Dim strValor As String

        For i As Integer = 0 To dt.Rows.Count - 1
            ' For "ACTUAL", the number is the 1-based row position of the referenced question
            ' in dtPreguntas, so it follows that table's row order. For "OTRO CASI", the
            ' number comes from ObtenerNroPreguntaOtroF. Tipo is matched exactly and
            ' case-sensitively. Any other Tipo, or an "ACTUAL" question absent from
            ' dtPreguntas, reuses the number from the previous row, or 0 on the first.
            If dt.Rows(i)("Tipo").ToString().Equals("ACTUAL") Then
                Dim rows() As DataRow = dtPreguntas.Select("IdPregunta = '" & dt.Rows(i)("IdPreguntaCalculo").ToString() & "'")
                If rows.Length > 0 Then
                    Nro_Pregunta = dtPreguntas.Rows.IndexOf(rows(0)) + 1
                End If
            ElseIf dt.Rows(i)("Tipo").ToString().Equals("OTRO CASI") Then
                Nro_Pregunta = Me.objFormato.ObtenerNroPreguntaOtroF(dt.Rows(i)("IdPreguntaCalculo").ToString())
            End If

            ' IdValorP adds a dot suffix only when it is not empty.
            strValor = dt.Rows(i)("IdValorP").ToString()

            If Not (strValor = "") Then strValor = "." + strValor

            ' Example: IdNemotecnico A7, question number 4 and IdValorP 2 turn A7 into "
            ' _____p.#4.2 ", with a space on each side; with IdValorP empty it becomes " _____p.#4
            ' ". Replace also matches A7 inside a longer token such as A71.
            expresion = expresion.Replace(dt.Rows(i)("IdNemotecnico").ToString(), " _____p.#" & Nro_Pregunta & strValor & " ")
        Next

        ' The returned text is what reemplazar puts in place of the original expression.
        Return expresion
    End Function

End Class
