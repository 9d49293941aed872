Option Explicit On

''' <summary>
''' The kind of a profile field, as mdlFormsGlobal.GetFieldType derives it from the field name.
''' The forms name the four kinds in five ways (the module's own names, the filter control's,
''' the list control's, the filter builder's and ADO's); the names of one kind share its value.
''' </summary>
Public Enum FieldType
    STRING_FIELD = 0
    dtm_text = 0
    Text = 0
    adVarChar = 0

    NUMERIC_FIELD = 1
    dtm_integer = 1
    Number = 1
    [Decimal] = 1
    adDecimal = 1

    DATE_FIELD = 2
    dtm_date = 2
    DateOnly = 2
    DateTime = 2
    DatePicker = 2
    adDBDate = 2

    YESNO_FIELD = 3
    dtm_yesno = 3
    checkbox = 3
    adBoolean = 3
End Enum

''' <summary>
''' The server's database, as clsServerConn.DatabaseType reports it (-1 when not connected).
''' Date literals and upper-casing in filters depend on it.
''' </summary>
Public Enum DornenoDbType
    ACCESS_DB = 0
    MSSQL_DB = 1
    ORACLE_DB = 2
End Enum

''' <summary>The document properties DornenoOdmaClass.GetDocInfo answers (ODMA's ODM_NAME is 2).</summary>
Public Enum OdmaProperties
    DocumentName = 2
End Enum

''' <summary>
''' Indices of the file-type images in RowPicker's image list; index 0 is the image of any other
''' file type.
''' </summary>
Public Enum enumImageIndices
    Doc = 1
    Docx = 2
    XLS = 3
    Xlsx = 4
    Mail = 5
    Pdf = 6
    Rtf = 7
    Tif = 8
    Text = 9
    Zip = 10
    Html = 11
    Image = 12
    Ppt = 13
    Pptm = 14
    Pptx = 15
    Xlsb = 16
    Xlsm = 17
End Enum
