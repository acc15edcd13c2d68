-- Tables read by ClassBusiness.BusinessLayer.

-- A question, the format and section it belongs to, its number within the format and
-- the option list (IdEtiqueta) that it shows.
CREATE TABLE Pregunta (
    IdPregunta uuid PRIMARY KEY,
    IdFormato uuid NOT NULL,
    IdSeccion uuid NOT NULL,
    IdNemotecnico varchar(50) NOT NULL,
    NroPregunta integer NOT NULL,
    IdEtiqueta uuid
);

-- The options of an option list, in display order.
CREATE TABLE Etiqueta (
    IdEtiqueta uuid NOT NULL,
    IdValor integer NOT NULL,
    Glosa text NOT NULL,
    Orden integer NOT NULL,
    PRIMARY KEY (IdEtiqueta, IdValor)
);

-- The script an option runs in one format and section.
CREATE TABLE OpcionPreguntaOculta (
    IdFormato uuid NOT NULL,
    IdSeccion uuid NOT NULL,
    IdPregunta uuid NOT NULL,
    IdValor integer NOT NULL,
    Script text,
    PRIMARY KEY (IdFormato, IdSeccion, IdPregunta, IdValor)
);

-- The fields attached to an option. IdAccion is the two-digit field code.
CREATE TABLE EtiquetaControl (
    IdEtiqueta uuid NOT NULL,
    IdValor integer NOT NULL,
    IdControl integer NOT NULL,
    IdAccion varchar(2) NOT NULL,
    Longitud integer NOT NULL DEFAULT 0,
    Decimales integer NOT NULL DEFAULT 0,
    Obligatorio integer NOT NULL DEFAULT 0,
    Label text,
    IdCombo integer,
    Script text,
    TextoCombo text,
    PRIMARY KEY (IdEtiqueta, IdValor, IdControl)
);

-- The saved answer of a one-value question in a filled form (IdCabecera).
CREATE TABLE Respuesta (
    IdCabecera integer NOT NULL,
    IdFormato uuid NOT NULL,
    IdSeccion uuid NOT NULL,
    IdPregunta uuid NOT NULL,
    Valor text,
    PRIMARY KEY (IdCabecera, IdFormato, IdSeccion, IdPregunta)
);

-- The saved options of an option question, and the text of their attached fields.
CREATE TABLE RespuestaValor (
    IdCabecera integer NOT NULL,
    IdFormato uuid NOT NULL,
    IdSeccion uuid NOT NULL,
    IdPregunta uuid NOT NULL,
    Valor integer NOT NULL,
    IdControl integer NOT NULL DEFAULT 0,
    Comentario text,
    PRIMARY KEY (IdCabecera, IdFormato, IdSeccion, IdPregunta, Valor, IdControl)
);

-- The entries of the drop-down lists, one row per language.
CREATE TABLE Parametro (
    IdCombo integer NOT NULL,
    IdIdioma varchar(2) NOT NULL,
    CodigoCombo varchar(20) NOT NULL,
    DescripcionParametro text NOT NULL,
    PRIMARY KEY (IdCombo, IdIdioma, CodigoCombo)
);

-- Departments, provinces and districts: "001" followed by two digits for each level.
CREATE TABLE Ubigeo (
    CodigoUbigeo varchar(9) PRIMARY KEY,
    DescripcionUbigeo text NOT NULL
);

-- Participant ids of a site and project.
CREATE TABLE Participante (
    Id integer PRIMARY KEY,
    PTID varchar(12) NOT NULL,
    CodigoLocal integer NOT NULL,
    CodigoProyecto integer NOT NULL,
    Asignado boolean NOT NULL DEFAULT false
);

-- The calculations shown in a question's option texts.
CREATE TABLE Calculo (
    IdFormato uuid NOT NULL,
    IdSeccion uuid NOT NULL,
    IdPregunta uuid NOT NULL,
    IdOrden integer NOT NULL,
    ExpresionCalculo text NOT NULL,
    PRIMARY KEY (IdFormato, IdSeccion, IdPregunta, IdOrden)
);

-- The questions a calculation refers to: Tipo is "ACTUAL" (this format) or "OTRO CASI".
CREATE TABLE CalculoPregunta (
    IdFormato uuid NOT NULL,
    IdSeccion uuid NOT NULL,
    IdPregunta uuid NOT NULL,
    IdOrden integer NOT NULL,
    Tipo varchar(10) NOT NULL,
    IdPreguntaCalculo uuid NOT NULL,
    IdValorP integer
);
