Namespace BusinessLayer

    ''' <summary>
    ''' Reads the saved answers of a filled form (IdCabecera) and the lists that the answers
    ''' are chosen from.
    ''' </summary>
    Public Class CBRespuesta

        ''' <summary>
        ''' Respuesta holds a single text Valor per question of the filled form. In the tests it
        ''' stores text, number, date, combo, district and free-id answers.
        ''' </summary>
        Public Function ObtenerRespuesta(ByVal IdCabecera As Integer, ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String) As DataTable
            Return ObtenerTabla("SELECT Valor FROM Respuesta " & _
                                "WHERE IdCabecera = @IdCabecera AND IdFormato = @IdFormato AND IdSeccion = @IdSeccion AND IdPregunta = @IdPregunta", _
                                ParametrosRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta))
        End Function

        ''' <summary>
        ''' RespuestaValor keeps several rows per question. IdControl 0 marks a chosen option in
        ''' Valor, and higher IdControl values hold that option's attached fields with their
        ''' Comentario. Sorting by Valor then IdControl puts each option before its fields, e.g.
        ''' (2,0) then (2,1,"detalle"). The ubigeo answer instead stores department, province and
        ''' district under IdControl 0, 1 and 2.
        ''' </summary>
        Public Function ObtenerRespuestaValor(ByVal IdCabecera As Integer, ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String) As DataTable
            Return ObtenerTabla("SELECT Valor, IdControl, Comentario FROM RespuestaValor " & _
                                "WHERE IdCabecera = @IdCabecera AND IdFormato = @IdFormato AND IdSeccion = @IdSeccion AND IdPregunta = @IdPregunta ORDER BY Valor, IdControl", _
                                ParametrosRespuesta(IdCabecera, IdFormato, IdSeccion, IdPregunta))
        End Function

        ''' <summary>
        ''' IdIdioma picks the language of the entries. Combo 10 in the tests gives Sí/No for "01"
        ''' and Yes/Nope for "02".
        ''' </summary>
        Public Function ObtenerParametrosIdioma(ByVal IdCombo As Integer, ByVal IdIdioma As String) As DataTable
            Return ObtenerTabla("SELECT CodigoCombo, DescripcionParametro FROM Parametro WHERE IdCombo = @IdCombo AND IdIdioma = @IdIdioma ORDER BY CodigoCombo", _
                                New NpgsqlParameter("IdCombo", IdCombo), New NpgsqlParameter("IdIdioma", IdIdioma))
        End Function

        ''' <summary>
        ''' Code length marks the level: 5 characters for a department, 7 for a province and 9 for a
        ''' district. Examples are "00115", "0011501" and "001150101".
        ''' </summary>
        Public Function ObtenerDepartamentos() As DataTable
            Return ObtenerTabla("SELECT CodigoUbigeo, DescripcionUbigeo FROM Ubigeo WHERE length(CodigoUbigeo) = 5 ORDER BY DescripcionUbigeo")
        End Function

        ''' <summary>
        ''' The districts of the province whose code is given, such as "0011501" for Lima.
        ''' </summary>
        Public Function ObtenerDistritos(ByVal CodigoUbigeo As String) As DataTable
            ' The first 7 characters of a district code are its province. So "0011501" yields
            ' "001150101" and "001150102", but not Huaral's "001150601".
            Return ObtenerTabla("SELECT CodigoUbigeo, DescripcionUbigeo FROM Ubigeo WHERE length(CodigoUbigeo) = 9 AND left(CodigoUbigeo, 7) = @CodigoUbigeo ORDER BY DescripcionUbigeo", _
                                New NpgsqlParameter("CodigoUbigeo", CodigoUbigeo))
        End Function

        ''' <summary>
        ''' Every district of the department of Lima ("00115"), so none of Callao ("00107").
        ''' </summary>
        Public Function ObtenerDistritoLimaExcCallao() As DataTable
            ' Matching only the 5-character department prefix takes in every province of Lima,
            ' such as Huaral. Callao's "001070101" starts with "00107" and is left out.
            Return ObtenerTabla("SELECT CodigoUbigeo, DescripcionUbigeo FROM Ubigeo WHERE length(CodigoUbigeo) = 9 AND left(CodigoUbigeo, 5) = '00115' ORDER BY DescripcionUbigeo")
        End Function

        ''' <summary>
        ''' Free ids are those not Asignado for both the site and the project. Of PT0001 to PT0004
        ''' at site 5 and project 9, PT0002 is assigned and PT0003 belongs to site 6. That leaves
        ''' ids 1 and 4, in PTID order.
        ''' </summary>
        Public Function GetListarIdsLibres(ByVal CodigoLocal As Integer, ByVal CodigoProyecto As Integer) As DataTable
            Return ObtenerTabla("SELECT Id, PTID FROM Participante WHERE CodigoLocal = @CodigoLocal AND CodigoProyecto = @CodigoProyecto AND NOT Asignado ORDER BY PTID", _
                                New NpgsqlParameter("CodigoLocal", CodigoLocal), New NpgsqlParameter("CodigoProyecto", CodigoProyecto))
        End Function

        ''' <summary>
        ''' Builds a new array on each call, with the three ids parsed as GUIDs. A malformed one
        ''' throws FormatException before any query runs.
        ''' </summary>
        Private Function ParametrosRespuesta(ByVal IdCabecera As Integer, ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String) As NpgsqlParameter()
            Return {New NpgsqlParameter("IdCabecera", IdCabecera), New NpgsqlParameter("IdFormato", New Guid(IdFormato)), _
                    New NpgsqlParameter("IdSeccion", New Guid(IdSeccion)), New NpgsqlParameter("IdPregunta", New Guid(IdPregunta))}
        End Function

    End Class

End Namespace
