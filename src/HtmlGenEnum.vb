''' <summary>
''' How a questionnaire is shown: Registro for a new form (no saved answer is read), the
''' editing modes, and the read-only and write-only modes that the fields switch on.
''' </summary>
Public Enum HtmlGenEnum
    Registro
    EdicionEnable
    EdicionDisable
    SoloLectura
    SoloLecturaCombo
    LecturaEscritura
    SoloEscritura
End Enum
