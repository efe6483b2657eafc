' Imports delimited text files into SQL Server tables, driven by settings held in
' CSVImporter_Config.mdb beside the executable. When the form is shown, it opens that Access file
' over Jet OLE DB and loads every enabled row of [Databases], each with its column mapping from
' [FieldsNames]. It then closes the config connection and processes each loaded entry in turn. For
' each entry it connects to SQL Server, empties the destination table, reads the CSV header and
' inserts each qualifying data row through a parameterized INSERT. Both connections are held in
' fields and used by the helper methods, so each helper assumes the matching Open call has already
' succeeded.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Text

Imports CSVImporter.modError

Public Class frmDebug

    ''' <summary>
    ''' Connection to the Access config file. OpenOLEDB opens it, and ReadIniDatabase closes it once
    ''' all settings are loaded, so no config reads can follow.
    ''' </summary>
    Private coDBConn As OleDbConnection
    ''' <summary>
    ''' Holds only the enabled entries read from [Databases], each with its field mapping.
    ''' StartCopyingData walks them in the order the reader returned them.
    ''' </summary>
    Private coDatabases As List(Of clsDatabase)

    ''' <summary>
    ''' SQL Server connection for the entry currently being copied. OpenSQLDB replaces it for each
    ''' entry, CopyData closes it in its Finally block, and ClearSQLDB and SaveRowToDatabase use it
    ''' as it stands.
    ''' </summary>
    Private coDBConnMSSQL As SqlConnection

    'Constructor
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Try

            ' Must be set before anything is logged, since AddToLog writes only in debug mode.
            gbIsInDebugMode = clsRegistry.IsDebugMode

            AddToLog("Application starts.", "I")

            If gbIsInDebugMode Then
                ' The delegate is assigned here only in debug mode.
                goDebugLog = New dDebugLog(AddressOf AddToLog)
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub
    
    ''' <summary>
    ''' All import work runs synchronously on the UI thread inside this handler; the DoEvents call
    ''' in AddToLog is what lets the window keep processing messages meanwhile.
    ''' </summary>
    Private Sub frmDebug_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            If gbIsInDebugMode Then
                WindowState = Windows.Forms.FormWindowState.Normal
            Else
                Me.Hide()
            End If


            ' Each step runs only if the previous one succeeded. A failed config open skips the
            ' import entirely, and ReadIniDatabase returns False when no enabled entry exists.
            If OpenOLEDB(Application.StartupPath, "CSVImporter_Config.mdb") Then

                If ReadIniDatabase() Then
                    StartCopyingData()
                Else
                    AddToLog("ReadIniDatabase() error.", "I")
                End If

            End If

            ' Without debug mode the form is hidden, so it is closed as soon as the import
            ' finishes or fails.
            If Not gbIsInDebugMode Then
                Me.Close()
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub

#Region " OLEDB config "

    ''' <summary>
    ''' Opens coDBConn on the given .mdb through the Jet 4.0 provider. When Open throws, the error
    ''' is reported and the function returns its default value False, so the caller skips all
    ''' further work.
    ''' </summary>
    Private Function OpenOLEDB(ByVal _sFilePath As String, ByVal _sFileName As String) As Boolean

        Dim loOLEDBBuilder As New OleDbConnectionStringBuilder

        Try

            AddToLog("Opening CSVImporter_Config.mdb database.", "I")

            loOLEDBBuilder.DataSource = Path.Combine(_sFilePath, _sFileName)
            loOLEDBBuilder.Provider = "Microsoft.Jet.OLEDB.4.0"

            coDBConn = New OleDbConnection(loOLEDBBuilder.ToString)
            coDBConn.Open()

            If coDBConn.State = ConnectionState.Open Then
                AddToLog("CSVImporter_Config.mdb is opened.", "I")
                OpenOLEDB = True
            Else
                AddToLog("CSVImporter_Config.mdb is NOT opened.", "I")
                OpenOLEDB = False
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try

    End Function

    Private Sub CloseOLEDB()
        Try

            If coDBConn.State = ConnectionState.Open Then
                AddToLog("Closing CSVImporter_Config.mdb.", "I")
                coDBConn.Close()
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub

#End Region

#Region " SQL config "

    ''' <summary>
    ''' Opens coDBConnMSSQL from a configured connection string. It returns False when the state is
    ''' not Open and, through the Boolean default, on any exception.
    ''' </summary>
    Private Function OpenSQLDB(ByVal _sConnectionString As String) As Boolean

        Dim loSQLBuilder As SqlConnectionStringBuilder

        Try
            ' The stored string may carry an OLE DB Provider entry, which
            ' SqlConnectionStringBuilder does not accept as a keyword, so that entry is removed
            ' first.
            loSQLBuilder = New SqlConnectionStringBuilder(CleanProvider(_sConnectionString))

            AddToLog("Connecting to " & loSQLBuilder.DataSource & ".", "I")

            coDBConnMSSQL = New SqlConnection(loSQLBuilder.ToString)
            coDBConnMSSQL.Open()

            If coDBConnMSSQL.State = ConnectionState.Open Then
                AddToLog(loSQLBuilder.DataSource & " connected succesfully.", "I")
                OpenSQLDB = True
            Else
                AddToLog(loSQLBuilder.DataSource & " connection failed.", "I")
                OpenSQLDB = False
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Function

    ''' <summary>
    ''' Closes the connection only when it is open, so a second call has no further effect.
    ''' </summary>
    Private Sub CloseSQLDB()
        Try
            If coDBConnMSSQL.State = ConnectionState.Open Then
                AddToLog("CloseSQLDB()", "I")
                coDBConnMSSQL.Close()
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the first Provider=...; segment, semicolon included. For 'Provider=SQLOLEDB;Data
    ''' Source=srv' the match is at 0 and the semicolon at 17, so 18 characters are removed, leaving
    ''' 'Data Source=srv'.
    ''' </summary>
    Private Function CleanProvider(ByVal _sCnnString As String) As String

        Dim liFirst As Integer
        Dim liSecond As Integer
        Dim lsCnnString As String = _sCnnString

        Try
            ' The search ignores case by using ToUpper, and the positions found in the upper-case
            ' copy are then applied to the original string.
            If _sCnnString.ToUpper.Contains("PROVIDER") Then
                liFirst = _sCnnString.ToUpper.IndexOf("PROVIDER")
                liSecond = _sCnnString.IndexOf(";", liFirst + 1)

                ' If Provider is the last entry and has no trailing semicolon, IndexOf returns -1
                ' and the string is returned unchanged.
                If liSecond > liFirst Then
                    lsCnnString = _sCnnString.Remove(liFirst, liSecond - liFirst + 1)
                End If
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
            lsCnnString = String.Empty
        End Try

        Return lsCnnString

    End Function

#End Region

#Region " Read from CSVImporter_Config.mdb "

    ''' <summary>
    ''' Loads [Databases] into coDatabases and returns True only when at least one enabled entry was
    ''' found. Disabled rows are read but dropped.
    ''' </summary>
    Private Function ReadIniDatabase() As Boolean

        Dim lbRet As Boolean = False
        Dim lmCommand As OleDbCommand
        Dim lmDataReader As OleDbDataReader = Nothing

        Dim loDatabase As clsDatabase

        Try
            lmCommand = New OleDb.OleDbCommand("SELECT * FROM [Databases]", coDBConn)

            lmDataReader = lmCommand.ExecuteReader

            coDatabases = New List(Of clsDatabase)

            AddToLog("Reading CSVImporter_Config.mdb.[Databases].", "I")

            While lmDataReader.Read

                loDatabase = New clsDatabase

                loDatabase.cnID = CLng(lmDataReader("Id"))
                loDatabase.cbEnabled = CBool(lmDataReader("Enabled"))
                loDatabase.csName = String.Empty & lmDataReader("Name")
                loDatabase.csConnectionString = String.Empty & lmDataReader("CnnString")
                loDatabase.csDestinationTable = String.Empty & lmDataReader("DestinationTable")
                loDatabase.csFieldsColumn = String.Empty & lmDataReader("FiledFieldName")
                loDatabase.csSource = String.Empty & lmDataReader("Source")
                loDatabase.csSeparator = String.Empty & lmDataReader("Separator")
                loDatabase.csValueBoundary = String.Empty & lmDataReader("ValueBoundary")
                loDatabase.cbConcatShortLines = CStr(lmDataReader("ConcatShortLines"))

                If loDatabase.cbEnabled Then
                    ' The mapping is read while the outer reader on the same connection is still
                    ' open. The entry's FiledFieldName value picks which [FieldsNames] column is
                    ' read for it.
                    loDatabase.coFields = ReadIniColumns(loDatabase.csFieldsColumn)

                    coDatabases.Add(loDatabase)
                End If

            End While

            AddToLog(coDatabases.Count.ToString & " databases found.", "I")

            If coDatabases.Count > 0 Then
                lbRet = True
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        Finally
            If lmDataReader IsNot Nothing Then lmDataReader.Close()

            ' The config connection is closed here whatever the outcome, so this method must be
            ' the last user of coDBConn.
            CloseOLEDB()
        End Try

        Return lbRet

    End Function

    ''' <summary>
    ''' Builds the field mapping for one entry from every row of [FieldsNames]. Each row yields one
    ''' colPBFields entry from the value of the column named by _sFields, plus PBItem and
    ''' ColumnName. If the query fails, the error is reported and Nothing is returned.
    ''' </summary>
    Private Function ReadIniColumns(ByVal _sFields As String) As colPBFields

        Dim lmCommand As OleDbCommand
        Dim lmDataReader As OleDbDataReader
        Dim loCollection As colPBFields

        Try
            ' The column name comes from configuration, so any ] is doubled to keep it inside the
            ' bracketed identifier; for example A]B becomes [A]]B].
            lmCommand = New OleDb.OleDbCommand("SELECT [FieldNumber],[PBItem],[ColumnName],[" & _sFields.Replace("]", "]]") & "] FROM [FieldsNames]", coDBConn)
            lmDataReader = lmCommand.ExecuteReader

            loCollection = New colPBFields

            AddToLog("Reading CSVImporter_Config.mdb.[FieldsNames]: " & _sFields & ".", "I")

            While lmDataReader.Read
                loCollection.Add(String.Empty & lmDataReader(_sFields), _
                                 String.Empty & lmDataReader("PBItem"), _
                                 String.Empty & lmDataReader("ColumnName"), True, "")

            End While
            lmDataReader.Close()

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try

        Return loCollection

    End Function

#End Region

    
    ''' <summary>
    ''' Copies each loaded entry in list order. CopyData catches its own exceptions, so one failing
    ''' entry does not stop the ones after it.
    ''' </summary>
    Private Sub StartCopyingData()
        Try
            AddToLog("StartCopyingData()", "I")

            For Each loDatabase As clsDatabase In coDatabases

                If loDatabase.cbEnabled Then
                    AddToLog("Copying " & loDatabase.csName, "I")

                    CopyData(loDatabase)

                Else
                    AddToLog("Not Copying " & loDatabase.csName, "I")
                End If
            Next

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the contents of one destination table with rows from its CSV source. The first line
    ''' is the header. Each later line is cleaned, split on the first character of csSeparator, and
    ''' matched column by column against the header through coFields, building a column-to-value
    ''' list for SaveRowToDatabase.
    ''' </summary>
    Private Sub CopyData(ByVal _oDatabase As clsDatabase)

        Dim liLineCounter As Integer = 0
        Dim lsData() As String
        Dim lsTMFields() As String
        Dim loDataList As SortedList(Of String, String)
        Dim lbSaveThisRow As Boolean = False
        Dim lmDataReader As StreamReader = Nothing
        Dim lsLine As String
        Dim lsContinuationLine As String

        Try
            If OpenSQLDB(_oDatabase.csConnectionString) Then
                ' The table is emptied before the source file is opened, so it ends up empty when
                ' the file cannot be read.
                ClearSQLDB(_oDatabase)

                AddToLog("CopyData() Database " & _oDatabase.csDestinationTable & " copying started.", "I")

                lmDataReader = New StreamReader(_oDatabase.csSource)
                loDataList = New SortedList(Of String, String)

                lsLine = lmDataReader.ReadLine

                If lsLine IsNot Nothing Then
                    ' The header is cleaned the same way as data rows, so configured header names
                    ' are matched after quotes have been removed.
                    lsLine = ClearString(lsLine, _oDatabase.csSeparator, _oDatabase.csValueBoundary)
                    lsTMFields = lsLine.Split(CChar(_oDatabase.csSeparator))

                    While lsLine IsNot Nothing
                        lsLine = lmDataReader.ReadLine

                        If lsLine IsNot Nothing Then

                            If CBool(_oDatabase.cbConcatShortLines) Then
                                ' A record with fewer fields than the header is taken to continue
                                ' on the following lines, which are joined without any separator.
                                ' With 5 header fields, 'a;b' plus 'c;d;e' gives 'a;bc;d;e' (4
                                ' fields), so one more line is appended. At end of file the short
                                ' record is kept as it is and then fails the length check below.
                                If (CountCharInString(lsLine, CChar(_oDatabase.csSeparator)) + 1) < lsTMFields.Length Then

                                    While (CountCharInString(lsLine, CChar(_oDatabase.csSeparator)) + 1) < lsTMFields.Length

                                        lsContinuationLine = lmDataReader.ReadLine
                                        ' liLineCounter counts every physical line after the
                                        ' header, continuation lines included, so the number in a
                                        ' 'Wrong CSV row' message is the last line consumed.
                                        liLineCounter += 1

                                        If lsContinuationLine IsNot Nothing Then
                                            lsLine += lsContinuationLine
                                        Else
                                            Exit While
                                        End If
                                    End While
                                End If
                            End If

                            liLineCounter += 1
                            lsLine = ClearString(lsLine, _oDatabase.csSeparator, _oDatabase.csValueBoundary)
                            lsData = lsLine.Split(CChar(_oDatabase.csSeparator))

                            ' trim long strings
                            CutLongStrings(lsData)
                            ' end trim long strings

                            If lsData.Length = lsTMFields.Length Then
                                ' A row is saved only if at least one phone column holds a
                                ' non-empty value made only of characters StripPhoneCharacters
                                ' removes. Invalid phone values are blanked but still inserted
                                ' with the row.
                                lbSaveThisRow = False

                                ' Header columns with no matching entry in coFields are skipped.
                                ' For a matched column, the first field whose TMFieldName equals
                                ' the header text exactly decides the destination column.
                                For liIndex As Integer = 0 To lsTMFields.Length - 1
                                    For Each loField As clsPBField In _oDatabase.coFields
                                        If loField.TMFieldName = lsTMFields(liIndex) Then


                                                If Trim(lsData(liIndex)) <> String.Empty _
                                                AndAlso (loField.DBFieldName = "Phone" _
                                                Or loField.DBFieldName = "CompletePhoneNumber" _
                                                Or loField.DBFieldName = "Phone2" _
                                                Or loField.DBFieldName = "CompletePhoneNumber2" _
                                                Or loField.DBFieldName = "Phone3" _
                                                Or loField.DBFieldName = "CompletePhoneNumber3" _
                                                Or loField.DBFieldName = "Phone4" _
                                                Or loField.DBFieldName = "CompletePhoneNumber4" _
                                                ) Then

                                                    ' StripPhoneCharacters returns empty only for values
                                                    ' built from digits and phone punctuation. '+49 (30)
                                                    ' 123-45' passes, while '12 ext 5' leaves 'ext' and
                                                    ' is blanked.
                                                    If StripPhoneCharacters(lsData(liIndex)) <> String.Empty Then
                                                        lsData(liIndex) = String.Empty
                                                    Else
                                                        lbSaveThisRow = True
                                                    End If

                                                End If

                                            ' SortedList.Add throws on a duplicate key, so two
                                            ' header columns mapped to the same DBFieldName end
                                            ' the whole import for this entry through the outer
                                            ' Catch.
                                            loDataList.Add(loField.DBFieldName, lsData(liIndex))
                                            Exit For
                                        End If
                                    Next
                                Next

                                ' A row without any valid phone value is dropped without being
                                ' logged.
                                If lbSaveThisRow Then
                                    SaveRowToDatabase(loDataList, _oDatabase)
                                End If

                            Else
                                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, String.Empty, "Wrong CSV row: " & liLineCounter.ToString, " Data: " & lsLine, Not Modal, True)
                            End If

                            ' The list is cleared after every row, rejected ones included, so
                            ' values never carry over into the next row.
                            loDataList.Clear()

                        End If
                    End While
                Else
                    AddToLog("CopyData() Error while reading " & _oDatabase.csSource, "I")
                End If

                AddToLog("CopyData() Database " & _oDatabase.csDestinationTable & " copying finished.", "I")
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        Finally
            ' The file and the SQL connection are released even when the loop stops on an
            ' exception part-way through the file.
            If lmDataReader IsNot Nothing Then lmDataReader.Close()

            If coDBConnMSSQL IsNot Nothing Then CloseSQLDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns what is left after removing every digit and common phone punctuation, trimmed. An
    ''' exception yields 'ERROR', which is non-empty, so CopyData then blanks the value.
    ''' </summary>
    Private Function StripPhoneCharacters(ByVal _sNumber As String) As String

        Dim lsDigitArray() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "/", "(", ")", "-", " ", "*", "  ", "#", "+", "."}
        Dim lsRet As String
        Dim lsDigit As String

        Try
            lsRet = _sNumber

            For Each lsDigit In lsDigitArray
                lsRet = lsRet.Replace(lsDigit, String.Empty)
            Next

            lsRet = Trim(lsRet)
            StripPhoneCharacters = lsRet

        Catch ex As Exception
            StripPhoneCharacters = "ERROR"
        End Try

    End Function

    ''' <summary>
    ''' Counts occurrences of _sDelimiter. CopyData adds one to get a line's field count, since n
    ''' separators split a line into n + 1 fields.
    ''' </summary>
    Public Function CountCharInString(ByVal _sInput As String, ByVal _sDelimiter As Char) As Integer

        Dim liCounter As Integer
        Dim lcSingleChar As Char

        For liCounter = 0 To _sInput.Length - 1
            lcSingleChar = _sInput(liCounter)

            If lcSingleChar = _sDelimiter Then
                CountCharInString += 1
            End If
        Next

    End Function

    ''' <summary>
    ''' Protects separators inside value boundaries, then strips all single and double quotes. From
    ''' each opening boundary up to the next one, every separator is replaced by a space; with
    ''' boundary " and separator ;, 1;"Smith; John";x becomes 1;Smith  John;x.
    ''' </summary>
    Private Function ClearString(ByVal _sText As String, ByVal _sSeparator As String, ByVal _sValueBoundary As String) As String
        Dim liFirst As Integer = 0
        Dim liSecond As Integer = 0

        Try

            If _sValueBoundary <> String.Empty Then
                ' liFirst moves past each closing boundary, so pairs are consumed left to right.
                ' The loop ends once a boundary search returns -1 or the start passes the end of
                ' the text.
                While liFirst >= 0 And _sText.Length > liFirst And liSecond >= 0
                    liFirst = _sText.IndexOf(_sValueBoundary, liFirst)
                    liSecond = _sText.IndexOf(_sValueBoundary, liFirst + 1)

                    If liFirst >= 0 And liSecond >= 0 Then
                        Dim lsClean As String = _sText.Substring(liFirst, liSecond - liFirst)

                        If lsClean.Length > 0 Then
                            ' Replace acts on every occurrence of the span in the text, not only
                            ' on the one just found.
                            _sText = _sText.Replace(lsClean, lsClean.Replace(_sSeparator, " "))
                        End If
                        liFirst = liSecond + 1
                    End If
                End While
            End If

            ' Quotes are removed even when no boundary is configured.
            ClearString = _sText.Replace("'", "").Replace(Chr(34), "")
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
            ClearString = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Shortens in place any value longer than 100 characters to its first 96 plus '...', 99
    ''' characters in all. The caller sees the change because the array itself is shared, even
    ''' though it is passed ByVal.
    ''' </summary>
    Private Sub CutLongStrings(ByVal _sArray() As String)
        Try
            If Not _sArray Is Nothing Then
                For i As Integer = 0 To _sArray.Length - 1
                    If _sArray(i).Length > 100 Then
                        _sArray(i) = _sArray(i).Substring(0, 96) & "..."
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row of the destination table over coDBConnMSSQL, which OpenSQLDB must already
    ''' have opened. The table name is bracketed with any ] doubled.
    ''' </summary>
    Private Sub ClearSQLDB(ByVal _oDatabase As clsDatabase)

        Dim lmCommand As SqlCommand

        Try

            AddToLog("ClearSQLDB() Clearing " & _oDatabase.csDestinationTable & " table.", "I")

            lmCommand = coDBConnMSSQL.CreateCommand()

            lmCommand.CommandText = "DELETE FROM [" & _oDatabase.csDestinationTable.Replace("]", "]]") & "]"
            lmCommand.ExecuteNonQuery()

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try

    End Sub

    Private Sub SaveRowToDatabase(ByVal _oDataList As SortedList(Of String, String), ByVal _oDatabase As clsDatabase)

        Dim lmCommand As SqlCommand

        Dim loInsertSB As New StringBuilder
        Dim loValuesSB As New StringBuilder
        Dim lsColumn As String
        Dim loElement As KeyValuePair(Of String, String)

        Try

            lmCommand = coDBConnMSSQL.CreateCommand()

            loInsertSB.Append("INSERT INTO [")
            loInsertSB.Append(_oDatabase.csDestinationTable.Replace("]", "]]"))

            loInsertSB.Append("] (")
            loValuesSB.Append(") VALUES (")

            ' Both loops walk the SortedList in its key order, so column names and parameter
            ' placeholders line up.
            For Each lsColumn In _oDataList.Keys
                loInsertSB.Append(lsColumn)
                loInsertSB.Append(",")

                loValuesSB.Append("@" & lsColumn)
                loValuesSB.Append(",")
            Next

            ' Drops the trailing comma from each part. CopyData calls this only after a phone
            ' value was added, so the list is never empty here.
            loInsertSB.Remove(loInsertSB.Length - 1, 1)
            loValuesSB.Remove(loValuesSB.Length - 1, 1)

            loValuesSB.Append(")")

            lmCommand.CommandText = loInsertSB.ToString & loValuesSB.ToString

            For Each loElement In _oDataList
                lmCommand.Parameters.Add("@" & loElement.Key, SqlDbType.VarChar).Value = loElement.Value
            Next

            lmCommand.ExecuteNonQuery()

        Catch ex As Exception
            ' A failed insert is reported, and CopyData carries on with the next row.
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try

    End Sub

    ''' <summary>
    ''' Clears only the displayed log text.
    ''' </summary>
    Private Sub cBtnClearLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBtnClearLog.Click
        Try
            cTxbLog.Text = String.Empty
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub

    ''' <summary>
    ''' In debug mode, prepends a timestamped line so the newest entry sits on top. DoEvents runs on
    ''' every call, so the form keeps processing messages during the long synchronous import.
    ''' </summary>
    Private Sub AddToLog(ByVal _sMsg As String, ByVal _sType As String)
        Try
            If gbIsInDebugMode Then
                Dim lsLogRow As String

                lsLogRow = Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & _sMsg

                cTxbLog.Text = lsLogRow & Environment.NewLine & cTxbLog.Text
            End If

            Application.DoEvents()

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, String.Empty, Not Modal, True)
        End Try
    End Sub


End Class
