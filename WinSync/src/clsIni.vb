' Keeps string settings in a DataSet mirrored to an XML file, where each category is a DataTable
' with a single row and each field is a string column. A read of a missing category or field first
' writes its default, so the file gains every key ever asked for. Every write and delete saves the
' whole DataSet. The constructor loads the file, creating it first if it is missing.
Imports System.IO

Public Class clsIni
    Private DS As New DataSet
    Private mXmlFile As String
    ' Jobs read and write settings from their own threads: each use of DS and of the file takes
    ' this lock, one for every instance, since the plug-ins keep their own on the same file.
    Private Shared ReadOnly Blocco As New Object
    Private _FlagSchema As Boolean = True
    Property FlagSchema As Boolean
        Set(ByVal value As Boolean)
            _FlagSchema = value
        End Set
        Get
            Return _FlagSchema
        End Get
    End Property

    Public Function GetSettings(Optional Category As String = "defaults",
                                 Optional Field As String = "default",
                                 Optional DefaultValue As String = "") As String
        ' WriteSettings takes the same lock again on this thread; SyncLock is re-entrant, so this
        ' does not deadlock.
        SyncLock Blocco
            If Not DS.Tables.Contains(Category) Then
                WriteSettings(Category, Field, DefaultValue)
            End If
            If Not DS.Tables(Category).Columns.Contains(Field) Then
                WriteSettings(Category, Field, DefaultValue)
            End If

            Return DS.Tables(Category).Rows(0)(Field)
        End SyncLock
    End Function

    Public Function DeleteSettings(Optional Category As String = "defaults",
                                 Optional Field As String = "default") As Boolean
        SyncLock Blocco
            If DS.Tables.Contains(Category) AndAlso DS.Tables(Category).Columns.Contains(Field) Then
                DS.Tables(Category).Columns.Remove(Field)
                mapWriteXml()
            End If
        End SyncLock
    End Function

    Public Function WriteSettings(Optional Category As String = "defaults",
                                   Optional Field As String = "default",
                                   Optional Value As String = "") As Boolean
        SyncLock Blocco
            If Not DS.Tables.Contains(Category) Then DS.Tables.Add(Category)
            If Not DS.Tables(Category).Columns.Contains(Field) Then DS.Tables(Category).Columns.Add(Field, GetType(String))
            ' Only row 0 is ever used: a first WriteSettings("ProxySettings","ProxyPort","8080")
            ' adds the table, the column and a row holding 8080, while a later call for ProxyUrl
            ' adds a column to that table and sets it in the same row.
            If DS.Tables(Category).Rows.Count = 0 Then
                Dim dr As DataRow = DS.Tables(Category).NewRow
                dr.BeginEdit()
                dr(Field) = Value
                dr.EndEdit()
                DS.Tables(Category).Rows.Add(dr)
            Else
                DS.Tables(Category).Rows(0)(Field) = Value
            End If

            mapWriteXml()
        End SyncLock
    End Function

    Public Sub New(Optional XmlFile As String = "")
        If XmlFile.Length = 0 Then
            XmlFile = Application.StartupPath & "\" & Application.ProductName & ".config"
        End If

        mXmlFile = XmlFile

        ReloadSettings()

    End Sub


    Private Function mapWriteXml() As Boolean
        ' With the schema written inline, the file carries the tables and column types, which
        ' ReloadSettings reads back with ReadSchema when the same flag is set.
        If _FlagSchema Then
            DS.WriteXml(mXmlFile, XmlWriteMode.WriteSchema)
        Else
            DS.WriteXml(mXmlFile)
        End If


    End Function

    Public Sub ReloadSettings()
        SyncLock Blocco
            If Not File.Exists(mXmlFile) Then mapWriteXml()
            ' Clear empties the rows but keeps the tables and columns, so ReadXml then refills
            ' them from the file instead of adding a second row.
            DS.Clear()
            If _FlagSchema Then
                DS.ReadXml(mXmlFile, XmlReadMode.ReadSchema)
            Else
                DS.ReadXml(mXmlFile)
            End If
        End SyncLock
    End Sub
End Class
