Namespace BusinessLayer

    ''' <summary>
    ''' Reads a question's answer options, the scripts they run and the fields attached to them.
    ''' </summary>
    Public Class CBEtiqueta

        ''' <summary>
        ''' The options are reached through the question's IdEtiqueta, so questions that share one
        ''' Etiqueta also share its options. They come in Orden order, not IdValor order. A question
        ''' with no Etiqueta rows yields an empty table. An IdPregunta that is not a GUID string
        ''' makes New Guid throw FormatException before the query runs.
        ''' </summary>
        Public Function ObtenerOpcionesPregunta(ByVal IdPregunta As String) As DataTable
            Return ObtenerTabla("SELECT e.IdEtiqueta, e.IdValor, e.Glosa FROM Pregunta p JOIN Etiqueta e ON e.IdEtiqueta = p.IdEtiqueta " & _
                                "WHERE p.IdPregunta = @IdPregunta ORDER BY e.Orden", _
                                New NpgsqlParameter("IdPregunta", New Guid(IdPregunta)))
        End Function

        ''' <summary>
        ''' Unlike its neighbours, this takes Guids that are already parsed. It returns one row per
        ''' option value, and that row's Script may be NULL, as for option 2 in the replay test.
        ''' </summary>
        Public Function ObtenerOpcionesPreguntaOculta(ByVal IdFormato As Guid, ByVal IdSeccion As Guid, ByVal IdPregunta As Guid) As DataTable
            Return ObtenerTabla("SELECT IdValor, Script FROM OpcionPreguntaOculta " & _
                                "WHERE IdFormato = @IdFormato AND IdSeccion = @IdSeccion AND IdPregunta = @IdPregunta ORDER BY IdValor", _
                                New NpgsqlParameter("IdFormato", IdFormato), New NpgsqlParameter("IdSeccion", IdSeccion), New NpgsqlParameter("IdPregunta", IdPregunta))
        End Function

        ''' <summary>
        ''' CInt turns IdValor into the integer key, so a non-numeric string throws. The option's
        ''' fields come back ordered by IdControl.
        ''' </summary>
        Public Function ObtenerControles(ByVal IdEtiqueta As String, ByVal IdValor As String) As DataTable
            Return ObtenerTabla("SELECT IdValor, IdControl, IdAccion, Longitud, Decimales, Obligatorio, Label, IdCombo, Script, TextoCombo " & _
                                "FROM EtiquetaControl WHERE IdEtiqueta = @IdEtiqueta AND IdValor = @IdValor ORDER BY IdControl", _
                                New NpgsqlParameter("IdEtiqueta", New Guid(IdEtiqueta)), New NpgsqlParameter("IdValor", CInt(IdValor)))
        End Function

    End Class

End Namespace
