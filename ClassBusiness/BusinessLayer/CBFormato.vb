Namespace BusinessLayer

    ''' <summary>
    ''' Reads the calculations shown in a question's option texts and the questions they refer to.
    ''' </summary>
    Public Class CBFormato

        ''' <summary>
        ''' Each row is one calculation of the question. Its IdOrden is the key that
        ''' ListarPreguntasCalculo takes to fetch the questions the calculation uses. In the tests,
        ''' ExpresionCalculo is text such as "P2 * 2" that also appears in an option's Glosa.
        ''' </summary>
        Public Function ObtenerCalculo(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String) As DataTable
            Return ObtenerTabla("SELECT ExpresionCalculo, IdOrden FROM Calculo " & _
                                "WHERE IdFormato = @IdFormato AND IdSeccion = @IdSeccion AND IdPregunta = @IdPregunta ORDER BY IdOrden", _
                                New NpgsqlParameter("IdFormato", New Guid(IdFormato)), New NpgsqlParameter("IdSeccion", New Guid(IdSeccion)), New NpgsqlParameter("IdPregunta", New Guid(IdPregunta)))
        End Function

        ''' <summary>
        ''' The inner join adds the referenced question's IdNemotecnico. It drops any
        ''' CalculoPregunta row whose IdPreguntaCalculo has no Pregunta row. Rows come by the
        ''' referenced question's NroPregunta, and IdValorP may be NULL, as in the "OTRO CASI" test.
        ''' </summary>
        Public Function ListarPreguntasCalculo(ByVal IdFormato As String, ByVal IdSeccion As String, ByVal IdPregunta As String, ByVal IdOrden As Integer) As DataTable
            Return ObtenerTabla("SELECT c.Tipo, c.IdPreguntaCalculo, c.IdValorP, p.IdNemotecnico FROM CalculoPregunta c JOIN Pregunta p ON p.IdPregunta = c.IdPreguntaCalculo " & _
                                "WHERE c.IdFormato = @IdFormato AND c.IdSeccion = @IdSeccion AND c.IdPregunta = @IdPregunta AND c.IdOrden = @IdOrden ORDER BY p.NroPregunta", _
                                New NpgsqlParameter("IdFormato", New Guid(IdFormato)), New NpgsqlParameter("IdSeccion", New Guid(IdSeccion)), New NpgsqlParameter("IdPregunta", New Guid(IdPregunta)), _
                                New NpgsqlParameter("IdOrden", IdOrden))
        End Function

        ''' <summary>
        ''' The number of the question within its own format.
        ''' </summary>
        Public Function ObtenerNroPreguntaOtroF(ByVal IdPregunta As String) As Integer
            ' Late binding converts the Object cell to Integer. With no matching row, Rows(0)
            ' throws, and a NULL NroPregunta fails the conversion. In the tests, NroPregunta 7
            ' surfaces in the mark "_____p.#7".
            Dim dt As DataTable = ObtenerTabla("SELECT NroPregunta FROM Pregunta WHERE IdPregunta = @IdPregunta", New NpgsqlParameter("IdPregunta", New Guid(IdPregunta)))
            Return dt.Rows(0)("NroPregunta")
        End Function

    End Class

End Namespace
