Option Strict On
Option Explicit On


''' <summary>
''' Each category is a DataTable holding a single row, and each field is a string column of that
''' row, so the file keeps one value per category and field.
''' </summary>
Public Class clsIni
    ' Legge e scrive il file di configurazione utilizzando un dataset
    ' I campi sono memorizzati nello schema tabella categoria campo
    Dim DS As New DataSet()
    Dim mXmlFile As String

    ''' <summary>
    ''' Reading a missing category or field creates it with DefaultValue and saves the file as a
    ''' side effect.
    ''' </summary>
    Public Function GetSettings(Optional ByVal Category As String = "defaults", Optional ByVal Field As String = "default", Optional ByVal DefaultValue As String = "") As String
        ' Gets value of a field
        If Not DS.Tables.Contains(Category) Then WriteSettings(Category, Field, DefaultValue) ' Crea la tabella di cateoria se non esiste
        If Not DS.Tables(Category).Columns.Contains(Field) Then WriteSettings(Category, Field, DefaultValue) ' Crea il campo se non esiste
        ' Row 0 always exists here, because WriteSettings creates it on the first write to a
        ' table.
        Return CStr(DS.Tables(Category).Rows(0)(Field))
    End Function

    Public Function DeleteSettings(Optional ByVal Category As String = "defaults", Optional ByVal Field As String = "default") As Boolean
        ' Deletes a field value from inifile
        If Not DS.Tables.Contains(Category) Then Exit Function
        If Not DS.Tables(Category).Columns.Contains(Field) Then Exit Function
        DS.Tables(Category).Columns.Remove(Field)
        mapWriteXml()
        Return True
    End Function

    Public Function WriteSettings(Optional ByVal Category As String = "defaults", Optional ByVal Field As String = "default", Optional ByVal Value As String = "") As Boolean
        ' Save value of a field
        If Not DS.Tables.Contains(Category) Then DS.Tables.Add(Category)
        If Not DS.Tables(Category).Columns.Contains(Field) Then DS.Tables(Category).Columns.Add(Field, GetType(String))
        ' Only the first write adds a row; later writes update row 0, so a category never gets a
        ' second row.
        If DS.Tables(Category).Rows.Count = 0 Then
            Dim dr As DataRow
            dr = DS.Tables(Category).NewRow()
            dr.BeginEdit()
            dr(Field) = Value
            dr.EndEdit()
            DS.Tables(Category).Rows.Add(dr)
        Else
            DS.Tables(Category).Rows(0)(Field) = Value
        End If
        mapWriteXml()
    End Function

    Private Function mapWriteXml() As Boolean
        ' Salva il file xml se il settingso cambiano
        If _FlagSchema Then
            DS.WriteXml(mXmlFile, XmlWriteMode.WriteSchema)
        Else
            DS.WriteXml(mXmlFile)
        End If
    End Function

    Public Sub New(Optional ByVal XmlFile As String = "")
        ' Inizializza ini con il file xml, se non è passato alcun file utilizza il nome predefinito
        ' \Application.ProductName & ".config"
        ' Crea il file se non esiste
        If XmlFile.Length = 0 Then XmlFile = Application.StartupPath & "\" & Application.ProductName & ".config"
        mXmlFile = XmlFile
        ' An empty dataset is written first so that ReadXml finds a file on the first run.
        If Not System.IO.File.Exists(XmlFile) Then mapWriteXml()
        ' The schema flag is read only during construction, so setting FlagSchema afterwards
        ' changes later writes, not how this file was loaded.
        If _FlagSchema Then
            DS.ReadXml(XmlFile, XmlReadMode.ReadSchema)
        Else
            DS.ReadXml(XmlFile)
        End If
    End Sub


    Private _FlagSchema As Boolean = True
    Public Property FlagSchema As Boolean
        Get
            Return _FlagSchema
        End Get
        Set(value As Boolean)
            _FlagSchema = value
        End Set
    End Property

End Class
