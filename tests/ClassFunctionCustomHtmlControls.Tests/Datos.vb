<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Writes the rows a test needs and sets up the page that the library renders into.
''' </summary>
Module Datos

    Public Sub Ejecutar(ByVal sql As String, ByVal ParamArray valores As Object())
        Using cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("ClassBusiness").ConnectionString)
            cn.Open()
            Using cmd As New NpgsqlCommand(sql, cn)
                For i As Integer = 0 To valores.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(valores(i), DBNull.Value))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A request for "/" with a Page as its handler, as while a Web Forms page renders.
    ''' </summary>
    Public Function Pagina() As Page
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        ' Once System.Web starts, Mono's ConfigurationManager reads the site's config: with this
        ' flag, the Web.config in .appPath (a copy of App.config), as under a web server.
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("Default.aspx", "", New StringWriter()))
        Dim p As New Page
        HttpContext.Current.Handler = p
        Return p
    End Function

    ''' <summary>
    ''' A new question of a new format and section, with one option per Glosa (IdValor 1, 2...).
    ''' </summary>
    Public Function NuevaPregunta(ByVal IdNemotecnico As String, ByVal ParamArray glosas As String()) As Pregunta
        Dim p As New Pregunta With {.IdFormato = Guid.NewGuid(), .IdSeccion = Guid.NewGuid(), .IdPregunta = Guid.NewGuid(), .IdEtiqueta = Guid.NewGuid()}
        Ejecutar("INSERT INTO Pregunta VALUES (@p0, @p1, @p2, @p3, 1, @p4)", p.IdPregunta, p.IdFormato, p.IdSeccion, IdNemotecnico, p.IdEtiqueta)
        For i As Integer = 0 To glosas.Length - 1
            Ejecutar("INSERT INTO Etiqueta VALUES (@p0, @p1, @p2, @p1)", p.IdEtiqueta, i + 1, glosas(i))
        Next
        Return p
    End Function

    Public Sub Ubigeos()
        For Each u As String() In {New String() {"00115", "Lima"}, New String() {"00107", "Callao"}, New String() {"0011501", "Lima"}, New String() {"0011506", "Huaral"}, _
                                   New String() {"0010701", "Callao"}, New String() {"001150101", "Lima"}, New String() {"001150102", "Ancon"}, _
                                   New String() {"001150601", "Huaral"}, New String() {"001070101", "Bellavista"}}
            Ejecutar("INSERT INTO Ubigeo VALUES (@p0, @p1) ON CONFLICT DO NOTHING", u(0), u(1))
        Next
    End Sub

    ''' <summary>
    ''' The HTML without the line breaks and indents that HtmlTextWriter puts between tags.
    ''' </summary>
    Public Function Plano(ByVal html As String) As String
        Return Regex.Replace(html, "\s*\n\s*", "")
    End Function

    Public Function Cuenta(ByVal html As String, ByVal patron As String) As Integer
        Return Regex.Matches(html, patron).Count
    End Function

End Module

Public Class Pregunta
    Public IdFormato, IdSeccion, IdPregunta, IdEtiqueta As Guid

    ''' <summary>
    ''' Saves an answer of this question in the filled form IdCabecera 1.
    ''' </summary>
    Public Sub Responder(ByVal Valor As String)
        Ejecutar("INSERT INTO Respuesta VALUES (1, @p0, @p1, @p2, @p3)", IdFormato, IdSeccion, IdPregunta, Valor)
    End Sub

    Public Sub ResponderValor(ByVal Valor As Integer, ByVal IdControl As Integer, ByVal Comentario As String)
        Ejecutar("INSERT INTO RespuestaValor VALUES (1, @p0, @p1, @p2, @p3, @p4, @p5)", IdFormato, IdSeccion, IdPregunta, Valor, IdControl, Comentario)
    End Sub

    Public Sub Control(ByVal IdValor As Integer, ByVal IdControl As Integer, ByVal IdAccion As String)
        Ejecutar("INSERT INTO EtiquetaControl (IdEtiqueta, IdValor, IdControl, IdAccion, Longitud) VALUES (@p0, @p1, @p2, @p3, 30)", IdEtiqueta, IdValor, IdControl, IdAccion)
    End Sub

    Public ReadOnly Property F As String
        Get
            Return IdFormato.ToString()
        End Get
    End Property
    Public ReadOnly Property S As String
        Get
            Return IdSeccion.ToString()
        End Get
    End Property
    Public ReadOnly Property P As String
        Get
            Return IdPregunta.ToString()
        End Get
    End Property
End Class
