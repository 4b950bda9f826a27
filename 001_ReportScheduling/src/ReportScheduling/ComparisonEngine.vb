' Compares two CSV audit reports, a reference and a target, and sorts the records that differ into
' Added, Deleted and Modified tables. CompareGivenInputs drives the run. Each input is first
' copied without its preamble into a working file under ProcessedFiles. The two copies are then
' queried together through the Jet text driver, which keeps only rows that occur in one file, and
' the result is written as a CSV under Results. Null primary-key cells in that CSV are replaced
' with "-". FilterData then groups the output by primary key: keys seen once are Added or Deleted,
' told apart by source folder, and keys seen more than once are Modified. Module fields carry
' paths, keys and the reference header between steps, so they must be set first, as
' CompareGivenInputs does, and grid helpers then mark changed cells and key columns.
Imports System.IO
Imports NTFSAuditorCommon

Namespace ReportScheduling
''' <summary>
''' Module members hold one set of paths, keys and results at a time, and each CompareGivenInputs
''' call overwrites them.
''' </summary>
Module ComparisonEngine

#Region " Variables "

    Public Const COMPARE_ALL As String = "Compare all"

#End Region

#Region " Declarations "
    Public Const APP_ROOT_NODE As String = "ArchiveNamesRootNode"

    Public Const APP_SUB_NODE As String = "ArchiveNamesSubNodes"

    Public Const APP_SUB_NODE_FURTHER As String = "ArchiveNamesSubNodes1"

    Public Const ADDED_RECORDS As String = "Added records"

    Public Const DELETED_RECORDS As String = "Deleted records"

    Public Const MODIFIED_RECORDS As String = "Modified records"

    Public Const ADDED As String = "Added"

    Public Const DELETED As String = "Deleted"

    Public Const MODIFIED As String = "Modified"

    Public Const NO_DATA_AVAILABLE As String = "No data is available"

    Public Const COMPARISON_DB As String = "Archive.src"

    ''' <summary>
    ''' Column that tags each compared row with the folder of the input file it came from;
    ''' CollectComparedData later cuts it to the folder's own name.
    ''' </summary>
    Public Const _FILE_PATH_COLUMN_ALIAS As String = "Compared Folder Name"

    ''' <summary>
    ''' Column holding the input file's last write time; WriteToCsv reformats it to show seconds and
    ''' CollectComparedData drops it from the results.
    ''' </summary>
    Public Const _FOLDER_DATE_COLUMN_ALIAS As String = "Report Date and Time"

    ''' <summary>
    ''' Used as the file-name prefix of the processed reference copy, so the reference and target
    ''' copies get distinct names even when made in the same second.
    ''' </summary>
    Public Const REF_ID As String = "REF"

    Public Const COMP_ID As String = "TGT"

    ''' <summary>
    ''' Subfolder of AppDataPath that receives the comparison output CSV and its rewritten numbered
    ''' copies.
    ''' </summary>
    Public Const _OUTPUT_FILE_FOLDER_NAME As String = "Results"

    ''' <summary>
    ''' Tag passed to WriteToLog together with the method name whenever a method here catches an
    ''' error.
    ''' </summary>
    Private Const ClassName As String = "NTFSAUDITOR-Main-modComparison"

    Public Const RESOURCE As String = "Shares"

    ''' <summary>
    ''' Paths of the trimmed working copies; their file names are used as Jet table names, and
    ''' DeleteProcessedFiles removes them once the output is written.
    ''' </summary>
    Private mstrProcessedReferenceFile As String = String.Empty
    Private mstrProcessedComparedFile As String = String.Empty
    ''' <summary>
    ''' Path of the current comparison CSV; WriteToCsv repoints it to a numbered sibling whenever
    ''' the target file already exists, and every later query reads from it.
    ''' </summary>
    Private mstrOutPutFilePath As String = String.Empty
    Private mstrAppDataPath As String = String.Empty
    Private mdsComparison As System.Data.DataSet = New DataSet
    ''' <summary>
    ''' Columns that identify one record; they decide whether a differing row counts as added,
    ''' deleted or modified.
    ''' </summary>
    Private mlstPrimaryKeys As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Header fields of the processed reference copy, filled only by BuildQueryForComparison; the
    ''' Count + 2 and Count + 3 column arithmetic in later methods depends on it.
    ''' </summary>
    Private mlstFields As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Original input paths; their folders tag each row's origin and their last write times fill
    ''' the date column.
    ''' </summary>
    Private mstrAbsoluteReferenceFile As String = String.Empty
    Private mstrAbsoluteTargetFile As String = String.Empty
    Private mstrComparedResource As String = String.Empty
#End Region

    Public Property FilesToDeleteList() As List(Of String)
        Get
            FilesToDeleteList = mlstFilesToDelete
        End Get
        Set(ByVal value As List(Of String))
            mlstFilesToDelete = value
        End Set
    End Property

    Public Property ComparedResource() As String
        Get
            ComparedResource = mstrComparedResource
        End Get
        Set(ByVal value As String)
            mstrComparedResource = value
        End Set
    End Property

    Public Property AbsoluteReferenceFile() As String
        Get
            AbsoluteReferenceFile = mstrAbsoluteReferenceFile
        End Get
        Set(ByVal lngInput As String)
            mstrAbsoluteReferenceFile = lngInput
        End Set
    End Property

    Public Property AbsoluteTargetFile() As String
        Get
            AbsoluteTargetFile = mstrAbsoluteTargetFile
        End Get
        Set(ByVal lngInput As String)
            mstrAbsoluteTargetFile = lngInput
        End Set
    End Property

    Public Property PrimaryKeys() As List(Of String)
        Get
            PrimaryKeys = mlstPrimaryKeys
        End Get
        Set(ByVal lngInput As List(Of String))
            mlstPrimaryKeys = lngInput
        End Set
    End Property

    Public Property AppDataPath() As String
        Get
            AppDataPath = mstrAppDataPath
        End Get
        Set(ByVal lngInput As String)
            mstrAppDataPath = lngInput
        End Set
    End Property

    Public Property OutPutFilePath() As String
        Get
            OutPutFilePath = mstrOutPutFilePath
        End Get
        Set(ByVal lngInput As String)
            mstrOutPutFilePath = lngInput
        End Set
    End Property

    Public Property ProcessedReferenceFile() As String
        Get
            ProcessedReferenceFile = mstrProcessedReferenceFile
        End Get
        Set(ByVal lngInput As String)
            mstrProcessedReferenceFile = lngInput
        End Set
    End Property

    Public Property ProcessedComparedFile() As String
        Get
            ProcessedComparedFile = mstrProcessedComparedFile
        End Get
        Set(ByVal lngInput As String)
            mstrProcessedComparedFile = lngInput
        End Set
    End Property

    ''' <summary>
    ''' Receives the Added, Deleted and Modified tables; CompareGivenInputs clears its data at the
    ''' start and hands it back through dsResults.
    ''' </summary>
    Public ComparedDataset As System.Data.DataSet = New DataSet

    ''' <summary>
    ''' Paths queued for DeleteResultFiles at the end of a comparison.
    ''' </summary>
    Private mlstFilesToDelete As List(Of String) = New List(Of String)

    ''' <summary>
    ''' Keeps each path once, so DeleteResultFiles does not try the same file twice;
    ''' CompareGivenInputs may queue the same output path both before and after null substitution.
    ''' </summary>
    Public Sub AddResultFiles(ByVal strfilepath As String)
        Try
            If Not mlstFilesToDelete.Contains(strfilepath) Then
                mlstFilesToDelete.Add(strfilepath)
            End If
        Catch ex As Exception
            ' As in every method here, the error is logged and swallowed; callers learn of failure
            ' only through return values or missing results.
            mGlob.WriteToLog(Err().Number, Err().Description, ClassName, "AddResultFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Skips paths that no longer exist; the first delete that throws ends the loop, and after
    ''' logging the remaining paths stay on disk.
    ''' </summary>
    Public Sub DeleteResultFiles(ByVal resultfile As List(Of String))
        Dim value As String

        Try
            For Each value In resultfile
                If File.Exists(value) Then
                    File.Delete(value)
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, ClassName, "DeleteResultFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Removes both working copies; it must run after PrepareComparedFile, whose query reads them.
    ''' </summary>
    Public Sub DeleteProcessedFiles()
        Try
            If File.Exists(mstrProcessedReferenceFile) Then
                File.Delete(mstrProcessedReferenceFile)
            End If
            If File.Exists(mstrProcessedComparedFile) Then
                File.Delete(mstrProcessedComparedFile)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, ClassName, "DeleteProcessedFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the Jet SQL that merges both processed copies and keeps only rows whose complete set
    ''' of field values occurs once in the union. Each row is tagged with its source folder and file
    ''' time. Returns an empty string when the reference header yields no fields or building fails,
    ''' which makes PrepareComparedFile stop.
    ''' </summary>
    Private Function BuildQueryForComparison() As String
        '' assuming if the first folder value is REF and second is compared
        Dim strQuery As String = String.Empty
        Dim strColumnName As String = String.Empty
        Dim strTempHeaderName As String = String.Empty
        Dim strFileNameTemp As String = String.Empty

        Const referenceFirstColumn As String = "Reference - "
        Const targetSecondColumn As String = "Target - "
        Dim referenceFileName As String = String.Empty
        Dim targetFileName As String = String.Empty
        Dim referenceFolderName As String = String.Empty
        Dim targetFolderName As String = String.Empty
        Dim referenceFolderDate As String = String.Empty
        Dim targetFolderDate As String = String.Empty

        Try

            referenceFileName = referenceFirstColumn & Path.GetFileName(AbsoluteReferenceFile)
            targetFileName = targetSecondColumn & Path.GetFileName(AbsoluteTargetFile)

            ' The input folders tag each row's origin, and Added and Deleted are later told apart
            ' only by this value, so the two inputs are expected to sit in different folders.
            referenceFolderName = Path.GetDirectoryName(AbsoluteReferenceFile)
            targetFolderName = Path.GetDirectoryName(AbsoluteTargetFile)

            ' The last write time is converted with the current culture's date format, and
            ' WriteToCsv later parses it back with CDate.
            referenceFolderDate = CStr(File.GetLastWriteTime(AbsoluteReferenceFile))
            targetFolderDate = CStr(File.GetLastWriteTime(AbsoluteTargetFile))

            ' The list is cleared and reread on every call, so it always matches the latest
            ' reference header; the target copy is assumed to use the same column names.
            If Not mlstFields Is Nothing Then
                mlstFields.Clear()
            End If
            If ProcessedReferenceFile.Length <> 0 Then
                GetAvailableFieldNames(ProcessedReferenceFile, mlstFields)
            End If

            ' Without header fields there is nothing to group by, so the query stays empty.
            If mlstFields.Count > 0 Then


                strFileNameTemp = Path.GetFileName(ProcessedReferenceFile)
                strTempHeaderName = Path.GetFileName(ProcessedComparedFile)
                ' MIN is needed only because folder and date are not in GROUP BY; with HAVING
                ' Count(*)=1 each group holds one row, so MIN returns that row's own folder and
                ' date.
                strQuery = "SELECT MIN([" & _FILE_PATH_COLUMN_ALIAS & "]) AS [" & _FILE_PATH_COLUMN_ALIAS & "]," _
                & "MIN([" & _FOLDER_DATE_COLUMN_ALIAS & "]) AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"

                For Each strColumnName In mlstFields
                    strQuery = strQuery & ",[" & strColumnName.ToString & "]"
                Next

                ' Folder names have apostrophes doubled so they stay valid SQL string literals.
                strQuery = strQuery & " FROM ( SELECT '" & Replace(referenceFolderName, "'", "''") & "' AS [" & _FILE_PATH_COLUMN_ALIAS & "]," _
                & "'" & referenceFolderDate & "' AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"

                For Each strColumnName In mlstFields
                    strQuery = strQuery & ",REF.[" & strColumnName.ToString & "]"
                Next

                ' UNION ALL keeps duplicates, so a row present in both copies appears twice in the
                ' inner set and forms a group of two.
                strQuery = strQuery & " FROM  [" & strFileNameTemp.ToString & "] AS REF" _
                & " UNION ALL SELECT '" & Replace(targetFolderName, "'", "''") & "' AS [" & _FILE_PATH_COLUMN_ALIAS & "]," _
                & "'" & targetFolderDate & "' AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"

                For Each strColumnName In mlstFields
                    strQuery = strQuery & ",TGT.[" & strColumnName.ToString & "]"
                Next

                ' Grouping is by every field, not only by the primary keys, so any difference in
                ' any column splits a record into two groups.
                strQuery = strQuery & " FROM [" & strTempHeaderName.ToString & "] AS TGT)" _
                & " GROUP BY "

                For Each strColumnName In mlstFields
                    strQuery = strQuery & "[" & strColumnName.ToString & "],"
                Next

                ' Removes the trailing comma left by the GROUP BY loop.
                strQuery = Mid(strQuery, 1, Len(strQuery) - 1)
                ' Example: REF has (A,Read),(B,Full) and TGT has (A,Read),(B,Read). The result is
                ' (B,Full) tagged with the reference folder and (B,Read) tagged with the target
                ' folder. A row repeated within one file and absent from the other also forms a
                ' group of two and is dropped.
                strQuery = strQuery & " HAVING Count(*)=1"

            End If

        Catch ex As Exception
            strQuery = ""
            WriteToLog(Err().Number, Err().Description, ClassName, "BuildQueryForComparison")
        End Try

        BuildQueryForComparison = strQuery

    End Function

    ''' <summary>
    ''' Reads only the first record of the CSV as the header, using TextFieldParser so quoted names
    ''' that contain commas stay whole. Empty names and any name containing NoName are skipped,
    ''' which leaves out header-less columns. Names are appended to lstFields rather than replacing
    ''' it, so callers clear it first. Returns True once a header record is read, even if every name
    ''' was skipped, and False for a missing file.
    ''' </summary>
    Private Function GetAvailableFieldNames(ByVal strFilePath As String, ByRef lstFields As List(Of String)) As Boolean

        Dim bReturn As Boolean = False
        Dim strFileds() As String = Nothing

        Try
            If File.Exists(strFilePath) Then
                Using objTextReader As New FileIO.TextFieldParser(strFilePath)
                    objTextReader.TextFieldType = FileIO.FieldType.Delimited
                    objTextReader.SetDelimiters(",")
                    strFileds = objTextReader.ReadFields()

                    If Not strFileds Is Nothing AndAlso strFileds.Length > 0 Then

                        If lstFields Is Nothing Then
                            lstFields = New List(Of String)
                        End If

                        For Each strFel As String In strFileds
                            If strFel.Length > 0 Then
                                If Not strFel.Contains("NoName") Then
                                    lstFields.Add(strFel.ToString)
                                End If
                            End If
                        Next
                        bReturn = True

                    End If

                End Using
            End If

        Catch exc As Exception
            bReturn = False
            WriteToLog(Err().Number, Err().Description, ClassName, "GetAvailableFieldNames")
        Finally
            If Not strFileds Is Nothing Then
                strFileds = Nothing
            End If
        End Try
        GetAvailableFieldNames = bReturn

    End Function

    ''' <summary>
    ''' Writes the first table of dsFinalSet as a fully quoted CSV with a header line and returns
    ''' True on success. Every header and data line ends with a comma after its last value. With no
    ''' rows, a NO_DATA_AVAILABLE line follows the header, and HasCompareData reads that line back
    ''' as the first cell.
    ''' </summary>
    Private Function WriteToCsv(ByVal strFilePath As String, ByVal dsFinalSet As DataSet) As Boolean
        Dim counter As Integer
        Dim strSpace As String = ""
        Dim objCurrentColumn As DataColumn
        Dim bReturnValue As Boolean = False
        Dim nextItemInRow As DataRow
        Dim swWriter As StreamWriter = Nothing
        Dim dtTableData As DataTable
        Dim actualColumnCount As Integer
        Dim actualRowCount As Integer
        Dim rowcoutner As Integer

        Try
            ' An existing file is never overwritten. The first free name of the form name(1).CSV,
            ' name(2).CSV and so on is used, and OutPutFilePath is repointed to it, so later reads
            ' follow the new file.
            If File.Exists(strFilePath) Then

                Dim i As Long = 0
                Dim newPath As String = String.Empty
                Dim strDirectoryPath As String = String.Empty
                Do Until i < 0
                    i = i + 1
                    strDirectoryPath = Path.GetDirectoryName(strFilePath)
                    newPath = Path.Combine(strDirectoryPath, Path.GetFileNameWithoutExtension(strFilePath) & "(" & i & ")" & ".CSV")
                    If Not File.Exists(newPath) Then
                        strFilePath = newPath
                        OutPutFilePath = strFilePath
                        Exit Do
                    End If
                Loop
            End If

            swWriter = File.CreateText(strFilePath)
            actualColumnCount = dsFinalSet.Tables(0).Columns.Count
            actualRowCount = dsFinalSet.Tables(0).Rows.Count

            With swWriter

                ' counter runs across all tables but writes nothing past the first table's column
                ' count, so only the first table's column names reach the header.
                For Each dtTableData In dsFinalSet.Tables
                    For Each objCurrentColumn In dtTableData.Columns
                        counter += 1
                        If counter <= actualColumnCount Then
                            .Write(AddDoubleQuotes(objCurrentColumn.ToString) & ",")
                        End If
                    Next
                Next
                counter = 0

                .WriteLine("")

                ' counter is reset for each row so the same column-count cap applies row by row.
                For Each nextItemInRow In dsFinalSet.Tables(0).Rows
                    For Each objCurrentColumn In dsFinalSet.Tables(0).Columns
                        counter += 1
                        ' A null becomes an empty quoted value, so every row keeps the same number
                        ' of fields as the header.
                        If IsDBNull(nextItemInRow(objCurrentColumn.ToString)) Then
                            strSpace = ""
                            .Write(AddDoubleQuotes(strSpace) & ",")
                        Else
                            strSpace = nextItemInRow(objCurrentColumn.ToString).ToString

                            ''set the td file times format to show seconds also.
                            If objCurrentColumn.ToString() = _FOLDER_DATE_COLUMN_ALIAS Then

                                ' Index 1 is read directly because the comparison query places the
                                ' date column second. The row itself is overwritten with the
                                ' formatted text, so the caller's dataset changes as well, and the
                                ' time shows seconds, such as 02:05:09 PM.
                                Dim val As Date = CDate(nextItemInRow(1))
                                nextItemInRow(1) = Format(val, "dddd, MMM d yyyy hh:mm:ss tt")
                                strSpace = CStr(nextItemInRow(1))

                            End If
                            '' end here

                            If counter <= actualColumnCount Then
                                .Write(AddDoubleQuotes(strSpace) & ",")
                            End If
                        End If
                    Next
                    rowcoutner = rowcoutner + 1
                    .WriteLine("")
                    counter = 0
                Next

                ' Marker line that HasCompareData checks to tell an empty comparison from one with
                ' results.
                If actualRowCount = 0 Then
                    .WriteLine(NO_DATA_AVAILABLE)
                End If

7:
                .Close()
            End With
            bReturnValue = True
        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "WriteToCsv")
        Finally
            dtTableData = Nothing
            If Not swWriter Is Nothing Then
                swWriter.Dispose()
            End If
        End Try

        WriteToCsv = bReturnValue
    End Function

    ''' <summary>
    ''' Adds double quotes to the data
    ''' </summary>
    ''' <param name="strInput"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddDoubleQuotes(ByVal strInput As Object) As String
        ' Wraps the value in quotes and doubles any quote inside it, the usual CSV escaping: ab"c
        ' becomes "ab""c".
        AddDoubleQuotes = """" & strInput.ToString().Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Replaces null primary-key cells in the output CSV with "-". The later filter queries count
    ''' keys with COUNT([key]) and join on REF.[key]=TGT.[key], and SQL skips nulls in both. Without
    ''' this step, rows with a null key would fall into no category. Returns True when there is no
    ''' output file or no keys; otherwise it returns False as soon as one rewrite fails, leaving the
    ''' remaining keys untouched.
    ''' </summary>
    Public Function ProcessComparedFileForNullValueSubstitution() As Boolean
        Dim strPrimaryKey As String = Nothing
        Dim objDataTable As DataTable = Nothing
        Dim Adp As OleDb.OleDbDataAdapter = Nothing
        Dim objConnectionString As String
        Dim objOutPutColumns As DataColumnCollection = Nothing
        Dim bReturnValue As Boolean = False
        Dim lstImportantFields As List(Of String) = Nothing

        Try
            bReturnValue = True
            If File.Exists(OutPutFilePath) Then
                If Not PrimaryKeys Is Nothing AndAlso PrimaryKeys.Count > 0 Then

                    ' Only keys that really have a null cell are rewritten, since each
                    ' DoSubstitution pass reads and rewrites the whole file.
                    If GetPrimaryKeysForSubstitution(lstImportantFields) Then
                        If Not lstImportantFields Is Nothing AndAlso lstImportantFields.Count > 0 Then
                            For I = 0 To lstImportantFields.Count - 1
                                strPrimaryKey = lstImportantFields.Item(I)
                                If Not strPrimaryKey Is Nothing Then
                                    bReturnValue = DoSubstitution(strPrimaryKey)
                                    If Not bReturnValue Then Exit For
                                End If
                            Next
                        End If
                    End If

                End If
            End If
        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "ProcessComparedFileForNullVlaueSubstitution")
        End Try

        ProcessComparedFileForNullValueSubstitution = bReturnValue
    End Function

    ''' <summary>
    ''' Probes each key with a WHERE [key] is null query and lists the keys whose probe returns
    ''' rows. A failed probe is logged inside ExecuteFilterQueryForSubstitution and treated as
    ''' having no nulls, so the loop goes on. An exception in this method empties the list and
    ''' returns False.
    ''' </summary>
    Private Function GetPrimaryKeysForSubstitution(ByRef ReturnListFields As List(Of String)) As Boolean

        Dim strFilterQuery As String
        Dim strPrimaryKey As String = Nothing
        Dim bReturnValue As Boolean = False

        Try
            ReturnListFields = New List(Of String)

            For iRowIndex As Integer = 0 To PrimaryKeys.Count - 1

                strPrimaryKey = PrimaryKeys.Item(iRowIndex)

                If Not strPrimaryKey Is Nothing Then
                    strFilterQuery = BuildQueryForPrimaryKeySubstitution(strPrimaryKey)
                    If strFilterQuery.Length > 0 Then
                        If ExecuteFilterQueryForSubstitution(strFilterQuery) Then
                            ReturnListFields.Add(strPrimaryKey)
                        End If
                        strPrimaryKey = ""
                    End If
                End If
            Next
            bReturnValue = True

        Catch exc As Exception
            bReturnValue = False
            ReturnListFields.Clear()
            WriteToLog(Err().Number, Err().Description, ClassName, "GetPrimaryKeysForSubstitution")
        End Try

        GetPrimaryKeysForSubstitution = bReturnValue

    End Function

    ''' <summary>
    ''' The Jet text driver treats each file in the Data Source folder as a table named after the
    ''' file, so the output file's name is the table. Example: key Name on (x).csv gives SELECT *
    ''' FROM [(x).csv] WHERE [Name] is null.
    ''' </summary>
    Private Function BuildQueryForPrimaryKeySubstitution(ByVal strKeyName As String) As String
        Dim strFilterQuery As String
        Dim strTempHeaderName As String
        Try
            strTempHeaderName = Path.GetFileName(OutPutFilePath)

            strFilterQuery = "SELECT * FROM [" & strTempHeaderName & "] WHERE [" & strKeyName & "] is null"
        Catch exc As Exception
            strFilterQuery = ""
            WriteToLog(Err().Number, Err().Description, ClassName, "BuildQueryForPrimaryKeySubstitution")
        End Try

        BuildQueryForPrimaryKeySubstitution = strFilterQuery

    End Function

    ''' <summary>
    ''' Loads the whole output CSV, sets every null cell of strColumn to "-", and writes the table
    ''' back through WriteComparedFile. When strColumn is not a column, the table is still rewritten
    ''' unchanged. A file with no data rows returns False without writing.
    ''' </summary>
    Private Function DoSubstitution(ByVal strColumn As String) As Boolean
        Dim objDataTable As DataTable = Nothing
        Dim objAdp As OleDb.OleDbDataAdapter = Nothing
        Dim bReturnValue As Boolean = False
        Dim strDirectoryName As String
        Dim strTempHeaderName As String
        Dim strConnectionString As String
        Dim strFilterQuery As String
        Dim iRowCount As Long
        Dim qActualOutPutDataset As DataSet = Nothing

        Try

            strDirectoryName = Path.GetDirectoryName(OutPutFilePath)
            strTempHeaderName = Path.GetFileName(OutPutFilePath)

            ' The Data Source is the folder with a trailing backslash and the file is named in the
            ' FROM clause; HDR=Yes makes the first line the column names.
            strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDirectoryName & "\;Extended Properties='text;HDR=Yes'"
            strFilterQuery = "SELECT * FROM [" & strTempHeaderName & "]"

            objAdp = New OleDb.OleDbDataAdapter(strFilterQuery, strConnectionString)
            objDataTable = New DataTable
            objAdp.Fill(objDataTable)

            If Not objDataTable Is Nothing AndAlso objDataTable.Rows.Count > 0 Then
                If objDataTable.Columns.Contains(strColumn) Then
                    For iRowCount = 0 To objDataTable.Rows.Count - 1
                        If IsDBNull(objDataTable.Rows(CInt(iRowCount)).Item(strColumn)) Then
                            objDataTable.Rows(CInt(iRowCount)).Item(strColumn) = "-"
                        End If
                    Next
                End If
                ' Because the output file already exists, WriteToCsv writes a numbered copy and
                ' moves OutPutFilePath to it, so the next key's pass reads this rewritten copy.
                bReturnValue = WriteComparedFile(objDataTable)
            End If
        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "DoSubstitution")
        Finally
            If Not objDataTable Is Nothing Then
                objDataTable.Dispose()
            End If

            If Not objAdp Is Nothing Then
                objAdp.Dispose()
            End If

        End Try

        DoSubstitution = bReturnValue

    End Function

    ''' <summary>
    ''' Wraps the table in a fresh DataSet because WriteToCsv writes the first table of a set.
    ''' </summary>
    Private Function WriteComparedFile(ByVal objTable As DataTable) As Boolean
        Dim bReturnValue As Boolean = False
        Dim qActualOutPutDataset As DataSet
        Try
            qActualOutPutDataset = New DataSet
            qActualOutPutDataset.Tables.Add(objTable)
            If Not qActualOutPutDataset Is Nothing Then

                ' Folder, date and fields take mlstFields.Count + 2 columns. When the re-read
                ' table has more than one column beyond those, the column at index Count + 3 is
                ' dropped before rewriting.
                If qActualOutPutDataset.Tables.Count > 0 AndAlso qActualOutPutDataset.Tables(0).Columns.Count > mlstFields.Count + 3 Then
                    qActualOutPutDataset.Tables(0).Columns.RemoveAt(mlstFields.Count + 3)
                End If
                bReturnValue = WriteToCsv(OutPutFilePath, qActualOutPutDataset)
            End If


        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "WriteComparedFile")
        End Try
        WriteComparedFile = bReturnValue
    End Function

    ''' <summary>
    ''' strColumnName holds a complete query, not a column name. Returns True only when that query
    ''' returns at least one row; an empty folder part of OutPutFilePath means no query runs and
    ''' False is returned.
    ''' </summary>
    Private Function ExecuteFilterQueryForSubstitution(ByVal strColumnName As String) As Boolean

        Dim objDataTable As DataTable = Nothing
        Dim objCommand As OleDb.OleDbDataAdapter = Nothing
        Dim bReturnValue As Boolean = False
        Dim strDirectoryName As String
        Dim strConnectionString As String


        Try

            strDirectoryName = Path.GetDirectoryName(OutPutFilePath)

            strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDirectoryName & "\;Extended Properties='text;HDR=Yes'"

            If strDirectoryName.Length > 0 Then

                objCommand = New OleDb.OleDbDataAdapter(strColumnName, strConnectionString)
                objDataTable = New DataTable
                objCommand.Fill(objDataTable)

            End If

            If Not objDataTable Is Nothing AndAlso objDataTable.Rows.Count > 0 Then
                bReturnValue = True
            End If

        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "ExecuteFilterQueryForSubstitution")
        Finally
            If Not objDataTable Is Nothing Then
                objDataTable.Dispose()
            End If
            If Not objCommand Is Nothing Then
                objCommand.Dispose()
            End If
        End Try

        ExecuteFilterQueryForSubstitution = bReturnValue
    End Function

    ''' <summary>
    ''' Returns True when the CSV exists and its first data row does not hold NO_DATA_AVAILABLE,
    ''' that is, when the comparison found at least one differing row. HDR=Yes consumes the header
    ''' line, so Rows(0).Item(0) is the first cell below it, which is where WriteToCsv puts the
    ''' marker for an empty result.
    ''' </summary>
    Public Function HasCompareData(ByVal strFilePath As String) As Boolean

        Dim objAdp As OleDb.OleDbDataAdapter = Nothing
        Dim objDs As System.Data.DataSet = Nothing
        Dim objCommand As OleDb.OleDbCommand = Nothing
        Dim strConnectionString As String
        Dim bReturnValue As Boolean = False
        Dim strDirectoryName As String
        Dim strTempFileName As String

        Try

            If File.Exists(strFilePath) Then

                strDirectoryName = Path.GetDirectoryName(strFilePath)
                strTempFileName = Path.GetFileName(strFilePath)

                ' Both the folder and the file name are needed: the folder forms the Data Source
                ' and the name forms the table.
                If strDirectoryName.Length > 0 And strTempFileName.Length > 0 Then

                    strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDirectoryName & "\;Extended Properties='text;HDR=Yes'"

                    objAdp = New OleDb.OleDbDataAdapter("SELECT * FROM [" & strTempFileName & "]", strConnectionString)

                    If Not objAdp Is Nothing Then
                        objDs = New DataSet
                        objAdp.Fill(objDs)

                        ''checking for the empty records
                        If Not objDs Is Nothing AndAlso objDs.Tables.Count > 0 AndAlso objDs.Tables(0).Rows.Count > 0 AndAlso objDs.Tables(0).Rows(0).Item(0) <> NO_DATA_AVAILABLE Then
                            bReturnValue = True
                        End If
                    End If
                End If
            Else
                bReturnValue = False
                WriteToLog(0, "Unable to find the output file.", ClassName, "HasData")
            End If

        Catch ex As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "HasData")
        Finally
            If Not objAdp Is Nothing Then
                objAdp.Dispose()
            End If
            If Not objDs Is Nothing Then
                objDs.Dispose()
            End If
            If Not objCommand Is Nothing Then
                objCommand.Dispose()
            End If

        End Try
        HasCompareData = bReturnValue
    End Function

    ''' <summary>
    ''' Copies a report CSV into ProcessedFiles without its preamble and returns the copy's path; an
    ''' empty source path returns Nothing. A file whose lines before the first blank line contain
    ''' two or more commas in total is treated as tabular, and all of its non-empty lines after the
    ''' first lngLinesToRemove are kept. Any other file is treated as having a preamble, and only
    ''' non-empty lines after its second blank line are kept.
    ''' </summary>
    Public Function PrepareProcessedFile(ByVal strApllicationDataPath As String, ByVal strSourceFilePath As String, ByVal strReportName As String _
                                         , ByVal strReportID As String, ByVal lngLinesToRemove As Long, Optional ByVal strproductName As String = Nothing) As String

        Dim strReadData As String
        Dim sreader As StreamReader = Nothing
        Dim swriter As StreamWriter = Nothing
        Dim lngCounter As Long = 1
        Dim strProcessedFilePath As String
        Dim strProcessedHeaderLinePath As String
        Dim lngFiledLinesCount As Integer
        Dim intNewLineCount As Integer
        Dim chrTempChar As Char
        Dim blnHasHeaderLine As Boolean

        strProcessedHeaderLinePath = Nothing

        Try
            If strSourceFilePath.Length > 0 Then


                strProcessedHeaderLinePath = PrepareProcessedFilePath(strApllicationDataPath _
                                        , strSourceFilePath, strReportName, strReportID)

                sreader = New StreamReader(strSourceFilePath)

                swriter = New StreamWriter(strProcessedHeaderLinePath)
                lngFiledLinesCount = 0
                intNewLineCount = 0

                Do
                    blnHasHeaderLine = False
                    strReadData = sreader.ReadLine()

                    ' Commas are counted only while no blank line has been seen, so the count
                    ' covers every line before the first blank line, not only the first line.
                    If intNewLineCount = 0 Then
                        If Not strReadData Is Nothing Then

                            For Each chrTempChar In strReadData

                                If chrTempChar = "," Then
                                    lngFiledLinesCount = lngFiledLinesCount + 1
                                End If

                            Next

                        End If

                    End If

                    ' Trace: "Title" (0 commas), "" (blank 1, counting stops), "Generated"
                    ' (skipped), "" (blank 2), "A,B,C" (written), and every later non-empty line
                    ' is written.
                    If (lngFiledLinesCount < 2) Then

                        ' At end of file strReadData is Nothing, which VB compares as equal to an
                        ' empty string, so the last pass also counts as a blank line before the
                        ' loop ends.
                        If strReadData = "" Then
                            intNewLineCount = intNewLineCount + 1
                        End If

                        If (intNewLineCount >= 2) And (strReadData <> "") Then
                            swriter.WriteLine(strReadData)
                        End If

                    ElseIf (lngCounter > lngLinesToRemove) And (strReadData Is Nothing = False) And (strReadData <> "") Then
                        ' CompareGivenInputs passes 0 lines to remove, so every non-empty line of
                        ' a tabular file is kept, including its header.
                        swriter.WriteLine(strReadData)
                    End If

                    lngCounter = lngCounter + 1

                Loop Until (strReadData Is Nothing)

                ' Flushes the copy before the finally block closes both streams, so the later Jet
                ' query sees the complete file.
                swriter.Flush()

            End If
        Catch exc As Exception
            WriteToLog(Err().Number, Err().Description, ClassName, "PrepareProcessedFile")
        Finally
            If (Not swriter Is Nothing) Then
                swriter.Close()
                swriter.Dispose()
            End If
            If (Not sreader Is Nothing) Then
                sreader.Close()
                sreader.Dispose()
            End If
        End Try

        PrepareProcessedFile = strProcessedHeaderLinePath

    End Function

    ''' <summary>
    ''' Builds AppDataPath\ProcessedFiles\&lt;id&gt;(day-Mon-year h'm's).csv and creates the folder
    ''' if needed. Apostrophes replace colons, which Windows file names cannot contain. The name
    ''' keeps parentheses and a space, so queries enclose it in brackets. Time parts are not zero
    ''' padded, so 9:05:03 gives 9'5'3. On an error the function returns Nothing.
    ''' </summary>
    Private Function PrepareProcessedFilePath(ByVal strApplicationDataPath As String, ByVal strFilePath As String _
                                              , ByVal strReportName As String, ByVal strReportID As String) As String

        Dim strDate As String = Nothing
        Dim strTime As String = Nothing
        Dim dirInfo As DirectoryInfo = Nothing
        Dim dtCurrentDateTime As String = Nothing
        Dim dtCurrentDate As String
        Dim dtCurrentTime As String = Nothing

        Try
            If Not Directory.Exists(strApplicationDataPath & "\ProcessedFiles") Then
                dirInfo = Directory.CreateDirectory(strApplicationDataPath & "\ProcessedFiles")
            End If

            dtCurrentDate = Now.Day & "-" & MonthName(Now.Month, True) & "-" & Now.Year
            dtCurrentTime = Now.Hour & "'" & Now.Minute & "'" & Now.Second
            dtCurrentDateTime = dtCurrentDate & " " & dtCurrentTime

            PrepareProcessedFilePath = strApplicationDataPath & "\ProcessedFiles\" & strReportID & "(" & dtCurrentDateTime & ").csv"

        Catch exc As Exception
            WriteToLog(Err().Number, Err().Description, ClassName, "PrepareProcessedFilePath")
        Finally
            If Not dirInfo Is Nothing Then
                dirInfo = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs the comparison query over the two processed copies and writes the rows found in only
    ''' one of them to a new CSV under Results, setting OutPutFilePath. Returns True only when the
    ''' query result contains every primary-key column and the CSV was written.
    ''' </summary>
    Public Function PrepareComparedFile() As Boolean

        Dim dsPreparedComparedData As DataSet
        Dim strQuery As String = Nothing
        Dim strConnectionSting As String = Nothing
        Dim objAdaper As OleDb.OleDbDataAdapter = Nothing
        Dim bReturnValue As Boolean = False
        Dim strLastDirectory As String

        dsPreparedComparedData = New DataSet

        Try

            If File.Exists(ProcessedReferenceFile) And File.Exists(ProcessedComparedFile) Then

                strQuery = BuildQueryForComparison()

                If strQuery.Length > 0 Then

                    ' The reference copy's folder is the Data Source; the target copy resolves
                    ' there too because both copies are created in the same ProcessedFiles folder.
                    strLastDirectory = Path.GetDirectoryName(ProcessedReferenceFile)

                    strConnectionSting = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strLastDirectory & "\;Extended Properties='text;HDR=Yes'"
                    objAdaper = New OleDb.OleDbDataAdapter(strQuery, strConnectionSting)

                    If Not objAdaper Is Nothing Then
                        If Not dsPreparedComparedData Is Nothing Then
                            dsPreparedComparedData.Dispose()
                            dsPreparedComparedData = New DataSet
                        Else
                            dsPreparedComparedData = New DataSet
                        End If
                        objAdaper.Fill(dsPreparedComparedData, "ComparedData")

                        ' Output is written only when every primary key is a column of the result,
                        ' because FilterData later groups on those columns.
                        If Not dsPreparedComparedData Is Nothing AndAlso HasPrimaryKeyFields(dsPreparedComparedData) Then

                            OutPutFilePath = PrepareOutputFilePath()

                            bReturnValue = WriteToCsv(OutPutFilePath, dsPreparedComparedData)

                        End If
                    End If
                End If
            End If

        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "PrepareComparedFile")
        Finally
            If Not objAdaper Is Nothing Then
                objAdaper.Dispose()
            End If

            dsPreparedComparedData.Dispose()
        End Try

        PrepareComparedFile = bReturnValue

    End Function

    ''' <summary>
    ''' Names the output AppDataPath\Results\(day-Mon-year h'm's).csv and creates Results if needed.
    ''' Two comparisons in the same second get the same name, and WriteToCsv then switches to a
    ''' numbered variant instead of overwriting.
    ''' </summary>
    Private Function PrepareOutputFilePath() As String
        Dim strDate As String = Nothing
        Dim strTime As String = Nothing
        Dim dirInfo As DirectoryInfo = Nothing
        Dim strFilepath As String = Nothing
        Dim folderName As String = Nothing
        Dim folderDate As String = Nothing
        Dim dtCurrentDateTime As String = Nothing

        Try

            If Not Directory.Exists(AppDataPath & "\" & _OUTPUT_FILE_FOLDER_NAME) Then
                dirInfo = Directory.CreateDirectory(AppDataPath & "\" & _OUTPUT_FILE_FOLDER_NAME)
            End If

            If ProcessedReferenceFile.Length > 0 Then
                folderName = Path.GetFileNameWithoutExtension(ProcessedReferenceFile)
            End If

            folderDate = Now.Day & "-" & MonthName(Now.Month, True) & "-" & Now.Year
            strTime = Now.Hour & "'" & Now.Minute & "'" & Now.Second
            dtCurrentDateTime = folderDate & " " & strTime
            folderName = Replace(folderName, " ", "")

            PrepareOutputFilePath = AppDataPath & "\" & _OUTPUT_FILE_FOLDER_NAME & "\(" & dtCurrentDateTime & ").csv"

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, ClassName, "PrepareOutPutFilePath")
        Finally
            If Not dirInfo Is Nothing Then
                dirInfo = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' True only when each non-null key is a column of the first table, stopping at the first
    ''' missing key. With an empty key list, or a list of only null entries, the result stays False,
    ''' so PrepareComparedFile writes nothing.
    ''' </summary>
    Private Function HasPrimaryKeyFields(ByVal dsComparedDataSet As DataSet) As Boolean
        Dim bReturnValue As Boolean = False
        Dim strTemp As String
        Dim I As Integer
        Try
            If Not dsComparedDataSet Is Nothing Then
                If dsComparedDataSet.Tables.Count > 0 AndAlso dsComparedDataSet.Tables(0).Columns.Count > 0 Then
                    For I = 0 To PrimaryKeys.Count - 1
                        strTemp = PrimaryKeys.Item(I)
                        If Not strTemp Is Nothing Then
                            bReturnValue = dsComparedDataSet.Tables(0).Columns.Contains(strTemp)
                            If Not bReturnValue Then Exit For
                        End If
                    Next
                End If
            End If

        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "HasPrimaryKeyFields")
        End Try

        HasPrimaryKeyFields = bReturnValue

    End Function

    ''' <summary>
    ''' Highlights the modified values in the datagrid
    ''' </summary>
    ''' <param name="dgReportData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HighlightModifiedValues(ByVal dgReportData As DataGridView) As Boolean

        Dim iColumnCount As Integer
        Dim bReturnValue As Boolean = False
        Dim bBackColorNeeds As Boolean
        Dim iRowCount As Long

        Try
            If dgReportData.Rows.Count > 0 Then

                ' Nulls become empty strings so the pairwise comparison below compares strings.
                ' Columns 0 and 1, the folder and date, are skipped here and in the comparison
                ' because they describe the source rather than the record.
                For iRowCount = 0 To dgReportData.Rows.Count - 1
                    For iColumnCount = 2 To dgReportData.ColumnCount - 1
                        If IsDBNull(dgReportData.Rows(CInt(iRowCount)).Cells(iColumnCount).Value) Then
                            dgReportData.Rows(CInt(iRowCount)).Cells(iColumnCount).Value = ""
                        End If
                    Next
                Next

                ' Rows are taken in pairs (0,1), (2,3) and so on, so each record's two versions
                ' must be adjacent with the first at an even index. With an odd row count the last
                ' row has no partner: 5 rows compare only (0,1) and (2,3).
                For iRowCount = 0 To dgReportData.Rows.Count - 2 Step 2
                    For iColumnCount = 2 To dgReportData.ColumnCount - 1

                        ' The <> comparison on two Object values is late bound; any difference
                        ' marks both cells red, bold and underlined.
                        If (dgReportData.Rows(CInt(iRowCount)).Cells(iColumnCount).Value <> dgReportData.Rows(CInt(iRowCount + 1)).Cells(iColumnCount).Value) Then
                            ''changing fore color for modified values
                            dgReportData.Rows(CInt(iRowCount)).Cells(iColumnCount).Style.ForeColor = Color.Red
                            dgReportData.Rows(CInt(iRowCount + 1)).Cells(iColumnCount).Style.ForeColor = Color.Red

                            ''Bold version
                            dgReportData.Rows(CInt(iRowCount)).Cells(iColumnCount).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                            dgReportData.Rows(CInt(iRowCount + 1)).Cells(iColumnCount).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)

                        End If

                    Next

                Next

                Dim iCounter = 0

                ' Backgrounds alternate by row, starting with LightGray at row 0, so each pair
                ' shows as a gray row above a white row.
                For iRowCount = 0 To dgReportData.Rows.Count - 1
                    If bBackColorNeeds = True Then
                        dgReportData.Rows(CInt(iRowCount)).DefaultCellStyle.BackColor = Color.White
                        bBackColorNeeds = False
                    Else
                        dgReportData.Rows(CInt(iRowCount)).DefaultCellStyle.BackColor = Color.LightGray
                        bBackColorNeeds = True
                    End If
                Next

                dgReportData.Refresh()
                bReturnValue = True
            End If

        Catch ex As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "HighlightModifiedValues")
        End Try

        HighlightModifiedValues = bReturnValue

    End Function

    ''' <summary>
    ''' To set asterik in the column name
    ''' </summary>
    ''' <param name="dgReportData"></param>
    ''' <param name="UniqueKeyList"></param>
    ''' <remarks></remarks>
    Public Sub HighlightPrimaryKeys(ByVal dgReportData As DataGridView, ByVal UniqueKeyList As List(Of String))

        Try

            Dim iColumnCount As Integer
            Dim iCounter As Integer

            ' Names match case-insensitively, and Exit For stops after the first matching key, so
            ' a key listed twice still adds one "**". Each call appends again, so a second call on
            ' the same grid shows "****".
            For iColumnCount = 0 To dgReportData.ColumnCount - 1
                For iCounter = 0 To UniqueKeyList.Count - 1
                    If dgReportData.Columns(iColumnCount).Name.ToLower = UniqueKeyList(iCounter).ToLower Then
                        dgReportData.Columns(iColumnCount).HeaderText = dgReportData.Columns(iColumnCount).HeaderText + "**"
                        Exit For
                    End If
                Next
            Next
        Catch exc As Exception
            WriteToLog(Err().Number, Err().Description, ClassName, "BuildFilterQueryForResults")
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Fills the ComparedDataset table for one comparison type from the current output CSV. It
    ''' builds a grouped query on the primary keys, runs it, narrows Added and Deleted rows by
    ''' source folder, and passes the rows to CollectComparedData. Returns True when a result table
    ''' was collected; the filepath argument is not read, since every query uses OutPutFilePath.
    ''' </summary>
    Public Function FilterData(ByVal comparisonType As ComparisonType, Optional ByVal filepath As String = Nothing) As Boolean

        Dim encomparisonType As Integer
        Dim bReturnValue As Boolean = False
        Dim strFilterQuery As String = Nothing
        Dim strOutputFileName As String = Nothing
        Dim dtSetFilteredData As DataSet = Nothing

        Try

            ' The type is also kept as an integer because CollectComparedData takes an Integer;
            ' Summary and AllTypes leave it at 0.
            If comparisonType = ComparisonType.Added Then
                encomparisonType = 0
            ElseIf comparisonType = ComparisonType.Deleted Then
                encomparisonType = 1
            ElseIf comparisonType = ComparisonType.Modified Then
                encomparisonType = 2
            End If

            ''headere naem of the sorce file to be used as table name
            ''in the query for data retrival
            strOutputFileName = Path.GetFileName(OutPutFilePath)
            strFilterQuery = BuildFilterQuery(strOutputFileName, comparisonType)

            If strFilterQuery IsNot Nothing AndAlso strFilterQuery.Length > 0 Then

                dtSetFilteredData = New DataSet

                If ExecuteFilterQueryForResults(dtSetFilteredData, strFilterQuery) Then
                    If Not dtSetFilteredData Is Nothing AndAlso dtSetFilteredData.Tables.Count > 0 AndAlso dtSetFilteredData.Tables(0).Rows.Count > 0 Then
                        ' For Added and Deleted the rows are narrowed to one source folder, while
                        ' for Modified every returned row is kept.
                        If BuildFilterIntermediateDataSet(dtSetFilteredData, comparisonType) Then
                            CollectComparedData(dtSetFilteredData.Tables("FinalResult"), encomparisonType)
                            bReturnValue = True
                        Else
                            ' When no row survives the narrowing, an empty table with the query's
                            ' columns is still collected, so the result set gets a table for this
                            ' type. When the query itself returns no rows, nothing is collected.
                            dtSetFilteredData.Tables(0).Rows.Clear()
                            CollectComparedData(dtSetFilteredData.Tables(0), encomparisonType)
                            bReturnValue = True
                        End If
                    End If
                End If
            Else
                ' An empty query, from having no keys or from a build failure, still yields an
                ' empty table with folder, date and field columns, so callers find the table for
                ' this type.
                Dim objTable As DataTable = New DataTable
                Dim incval As Integer = 0
                objTable.Columns.Add(_FILE_PATH_COLUMN_ALIAS)
                objTable.Columns.Add(_FOLDER_DATE_COLUMN_ALIAS)
                For incval = 0 To mlstFields.Count - 1
                    objTable.Columns.Add(mlstFields.Item(incval))
                Next


                If encomparisonType = 0 Then
                    If ComparedDataset.Tables.Contains(ADDED) = False Then
                        ComparedDataset.Tables.Add(ADDED)
                    End If

                    ComparedDataset.Tables(ADDED).Merge(objTable)
                ElseIf encomparisonType = 1 Then
                    If ComparedDataset.Tables.Contains(DELETED) = False Then
                        ComparedDataset.Tables.Add(DELETED)
                    End If

                    ComparedDataset.Tables(DELETED).Merge(objTable)
                ElseIf encomparisonType = 2 Then
                    If ComparedDataset.Tables.Contains(MODIFIED) = False Then
                        ComparedDataset.Tables.Add(MODIFIED)
                    End If
                    ComparedDataset.Tables(MODIFIED).Merge(objTable)
                End If

            End If

        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "FilterData")
        Finally
            ' Restores the arrow cursor on every path, including failures.
            Cursor.Current = Cursors.Arrow
            If Not dtSetFilteredData Is Nothing Then
                dtSetFilteredData.Tables.Clear()
                dtSetFilteredData = Nothing
            End If
        End Try
        FilterData = bReturnValue
    End Function

    ''' <summary>
    ''' Adds a FinalResult table that holds only the rows of the first table from the relevant
    ''' input. Added keeps rows tagged with the target's folder and Deleted keeps rows tagged with
    ''' the reference's folder. Example: output rows [refdir,B,Full], [tgtdir,B,Read] and
    ''' [tgtdir,C,Read] with key Name: C occurs once and comes from tgtdir, so it is Added, while B
    ''' occurs twice and is handled as Modified. Returns True only if at least one row is copied.
    ''' </summary>
    Private Function BuildFilterIntermediateDataSet(ByRef dsQueriedDataSet As DataSet, ByVal enumComparisonType As ComparisonType) As Boolean

        Dim dsColumn As DataColumn
        Dim drQueriedDataSet() As DataRow = Nothing
        Dim strFilterQuery As String = String.Empty
        Dim dsNextRecord As DataRow
        Dim bReturnValue As Boolean = False
        Dim strDirectoryName As String = String.Empty
        Dim strTempHeaderName As String = String.Empty


        Try

            Select Case enumComparisonType
                Case ComparisonType.Added
                    strDirectoryName = Path.GetDirectoryName(AbsoluteTargetFile)
                    ' Apostrophes in the folder are doubled for the DataTable filter expression.
                    strFilterQuery = "[" & _FILE_PATH_COLUMN_ALIAS & "]='" _
                                    & Replace(strDirectoryName, "'", "''") & "'"
                    Exit Select

                Case ComparisonType.Deleted
                    strDirectoryName = Path.GetDirectoryName(AbsoluteReferenceFile)
                    strFilterQuery = "[" & _FILE_PATH_COLUMN_ALIAS & "]='" _
                                   & Replace(strDirectoryName, "'", "''") & "'"

                    Exit Select
            End Select

            ' An empty filter, used for Modified and any other type, makes Select return every
            ' row.
            drQueriedDataSet = dsQueriedDataSet.Tables(0).Select(strFilterQuery)

            If Not drQueriedDataSet Is Nothing AndAlso drQueriedDataSet.Length >= 0 Then

                ' FinalResult is added to the caller's set, which is why the set is passed ByRef
                ' and FilterData reads the table by name; its columns copy the query's column
                ' names without their types.
                dsQueriedDataSet.Tables.Add("FinalResult")

                For Each dsColumn In dsQueriedDataSet.Tables(0).Columns
                    dsQueriedDataSet.Tables("FinalResult").Columns.Add(dsColumn.ToString)
                Next

                For Each dsNextRecord In drQueriedDataSet

                    dsQueriedDataSet.Tables("FinalResult").Rows.Add(dsNextRecord.ItemArray)
                    bReturnValue = True
                Next

            End If

        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "BuildFilterQueryForResults")
        Finally
            If Not drQueriedDataSet Is Nothing Then
                drQueriedDataSet = Nothing
            End If
        End Try

        BuildFilterIntermediateDataSet = bReturnValue
    End Function

    ''' <summary>
    ''' Cleans a filter result and merges it into the ComparedDataset table for its type. The NoName
    ''' column is removed, the date column is dropped, and each full folder path is cut to its last
    ''' segment, so C:\Audits\Week1 becomes Week1. Rows holding the NO_DATA_AVAILABLE marker keep
    ''' their value.
    ''' </summary>
    Private Sub CollectComparedData(ByVal objResults As DataTable, ByVal enumComparingType As Integer)
        Dim dsNextRecord As DataRow
        Dim strParentFileName As String

        Try

            If Not objResults Is Nothing AndAlso objResults.Columns.Contains("NoName") Then
                objResults.Columns.Remove("NoName")
            End If


            If Not objResults Is Nothing AndAlso objResults.Columns.Contains(_FILE_PATH_COLUMN_ALIAS) _
            AndAlso objResults.Columns.Contains(_FOLDER_DATE_COLUMN_ALIAS) Then
                objResults.Columns.Remove(_FOLDER_DATE_COLUMN_ALIAS)
                For Each dsNextRecord In objResults.Rows
                    ' The marker row is left alone so it stays readable in the results.
                    If Not dsNextRecord.Item(_FILE_PATH_COLUMN_ALIAS) Is Nothing AndAlso Not dsNextRecord.Item(_FILE_PATH_COLUMN_ALIAS) = NO_DATA_AVAILABLE Then
                        strParentFileName = Path.GetFileName(CStr(dsNextRecord.Item(_FILE_PATH_COLUMN_ALIAS)))
                        dsNextRecord.Item(_FILE_PATH_COLUMN_ALIAS) = strParentFileName
                    End If
                Next

            End If

            ' Added and Deleted merge into the rows already there, while Modified is cleared
            ' first, so only the latest Modified result remains. Merge brings in the source
            ' columns when the target table is new and empty.
            Select Case enumComparingType


                Case ComparisonType.Added
                    If ComparedDataset.Tables.Contains(ADDED) = False Then
                        ComparedDataset.Tables.Add(ADDED)
                    End If
                    ComparedDataset.Tables(ADDED).Merge(objResults)

                Case ComparisonType.Deleted
                    If ComparedDataset.Tables.Contains(DELETED) = False Then
                        ComparedDataset.Tables.Add(DELETED)
                    End If
                    ComparedDataset.Tables(DELETED).Merge(objResults)

                Case ComparisonType.Modified
                    If ComparedDataset.Tables.Contains(MODIFIED) = False Then
                        ComparedDataset.Tables.Add(MODIFIED)
                    End If
                    ComparedDataset.Tables(MODIFIED).Rows.Clear()
                    ComparedDataset.Tables(MODIFIED).Merge(objResults)

                Case Else
                    'Do nothing for now
            End Select

        Catch exc As Exception
            WriteToLog(Err().Number, Err().Description, ClassName, "CollectComparedData")
        Finally
            ' The source table is emptied on every path, including after a failure.
            objResults.Clear()
            objResults = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds the query for data retrival for reports
    ''' </summary>
    ''' <param name="filename">
    ''' Compared output file headre naem to be used as table name in queery
    ''' </param>
    ''' <param name="encomparisonType">
    ''' enumeration type to decide whether for added, deleted or modified data
    ''' </param>
    ''' <returns>
    ''' SQL query for data retrival
    ''' </returns>
    ''' <remarks></remarks>
    Friend Function BuildFilterQuery(ByVal filename As String, ByVal encomparisonType As ComparisonType) As String
        Dim strFilterQuery As String = String.Empty
        Dim strFilterColumnName As String = String.Empty

        Try
            If Not PrimaryKeys Is Nothing Then
                If PrimaryKeys.Count > 0 Then

                    strFilterQuery = "SELECT REF.* FROM [" & filename.ToString & "] AS REF,(SELECT "

                    For Each strFilterColumnName In PrimaryKeys
                        If Not strFilterColumnName Is Nothing Then
                            strFilterQuery = strFilterQuery & "[" & strFilterColumnName.ToString & "]" & ","
                        End If
                    Next
                    ' Removes the trailing comma of the select list; the same trim follows the
                    ' GROUP BY list.
                    strFilterQuery = Mid(strFilterQuery, 1, Len(strFilterQuery) - 1)
                    strFilterQuery = strFilterQuery & " FROM [" & filename.ToString & "]" _
                          & " GROUP BY "

                    For Each strFilterColumnName In PrimaryKeys
                        If Not strFilterColumnName Is Nothing Then
                            strFilterQuery = strFilterQuery & "[" & strFilterColumnName.ToString & "]" & ","
                        End If
                    Next

                    strFilterQuery = Mid(strFilterQuery, 1, Len(strFilterQuery) - 1)
                    strFilterQuery = strFilterQuery & " HAVING"

                    ' Since the output already holds only rows unique across both inputs, a key
                    ' seen once lies in one input only, and a key seen twice has a different
                    ' version in each input.
                    If encomparisonType = ComparisonType.Added Or encomparisonType = ComparisonType.Deleted Then
                        For Each strFilterColumnName In PrimaryKeys
                            If Not strFilterColumnName Is Nothing Then
                                strFilterQuery = strFilterQuery & " count([" & strFilterColumnName.ToString & "])=1 AND"
                            End If
                        Next
                    ElseIf encomparisonType = ComparisonType.Modified Then
                        For Each strFilterColumnName In PrimaryKeys
                            If Not strFilterColumnName Is Nothing Then
                                strFilterQuery = strFilterQuery & " count([" & strFilterColumnName.ToString & "])>1 AND"
                            End If
                        Next
                    End If

                    ' Subtracting 4 removes the trailing " AND"; the same trim closes the WHERE
                    ' clause below.
                    strFilterQuery = Mid(strFilterQuery, 1, Len(strFilterQuery) - 4)
                    ' Both REF and TGT read the same output file: TGT lists key values by
                    ' occurrence count, and the join returns the full REF rows for those keys.
                    strFilterQuery = strFilterQuery & ") AS TGT WHERE"

                    For Each strFilterColumnName In PrimaryKeys
                        If Not strFilterColumnName Is Nothing Then
                            strFilterQuery = strFilterQuery & " REF.[" & strFilterColumnName.ToString & "]=TGT.[" & strFilterColumnName.ToString & "]" & " AND"
                        End If
                    Next
                    strFilterQuery = Mid(strFilterQuery, 1, Len(strFilterQuery) - 4)

                End If
            Else
                strFilterQuery = ""
            End If

        Catch exc As Exception
            strFilterQuery = ""
            WriteToLog(Err().Number, Err().Description, ClassName, "BuildFilterQueryForResults")
        End Try

        BuildFilterQuery = strFilterQuery
    End Function

    ''' <summary>
    ''' Queries the data for results
    ''' </summary>
    ''' <param name="dsQueriedDataSet">
    ''' Output DataSet
    ''' </param>
    ''' <param name="strFilterQuery"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecuteFilterQueryForResults(ByRef dsQueriedDataSet As DataSet, ByVal strFilterQuery As String) As Boolean

        Dim strFilterConnectionString As String
        Dim strDirectoryName As String
        Dim Adp As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim bReturnValue As Boolean = False
        Dim iColumnCount As Long
        Dim iColumnsToRemove As Long
        Dim iNoOfColumnsInOutPut As Integer

        Try
            If OutPutFilePath.Length > 0 Then

                strDirectoryName = Path.GetDirectoryName(OutPutFilePath)
                strFilterConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDirectoryName & "\;Extended Properties='text;HDR=Yes'"

                If strDirectoryName.Length > 0 And strFilterConnectionString.Length > 0 Then

                    Adp = New OleDb.OleDbDataAdapter(strFilterQuery, strFilterConnectionString)

                    If Not Adp Is Nothing Then
                        If Not dsQueriedDataSet Is Nothing Then
                            ' The incoming set is disposed and replaced, and because the parameter
                            ' is ByRef the caller's variable ends up pointing at the filled set.
                            dsQueriedDataSet.Dispose()
                            dsQueriedDataSet = New DataSet
                        Else
                            dsQueriedDataSet = New DataSet
                        End If

                        Adp.Fill(dsQueriedDataSet)

                        ' Returns True only when the result has more than mlstFields.Count + 2
                        ' columns (folder, date and fields); a table with exactly that many
                        ' returns False.
                        If Not dsQueriedDataSet Is Nothing AndAlso dsQueriedDataSet.Tables.Count > 0 AndAlso dsQueriedDataSet.Tables(0).Columns.Count > mlstFields.Count + 2 Then

                            bReturnValue = True

                            ' Extra trailing columns are removed from the end. Example: 3 fields
                            ' and 6 columns give iColumnsToRemove = 1, and index 5 is removed; 7
                            ' columns remove index 6 and then index 5.
                            iColumnsToRemove = dsQueriedDataSet.Tables(0).Columns.Count - (mlstFields.Count + 2)
                            iNoOfColumnsInOutPut = dsQueriedDataSet.Tables(0).Columns.Count

                            For iColumnCount = 1 To iColumnsToRemove
                                dsQueriedDataSet.Tables(0).Columns.RemoveAt(CInt(iNoOfColumnsInOutPut - iColumnCount))
                            Next
                        End If
                    End If
                End If
            End If

        Catch exc As Exception
            bReturnValue = False
            WriteToLog(Err().Number, Err().Description, ClassName, "ExecuteFilterQueryForResults")
        Finally
            If Not Adp Is Nothing Then
                Adp.Dispose()
            End If
        End Try

        ExecuteFilterQueryForResults = bReturnValue

    End Function

    ''' <summary>
    ''' Get the primary fileds of the given report form the ApplicationSettings.XML file
    ''' </summary>
    ''' <param name="reportName">Name of the report</param>
    ''' <param name="Productname"></param>
    ''' <returns>List of keys</returns>
    ''' <remarks></remarks>
    Public Function GetPrimarykeys(ByVal reportName As String, ByVal Productname As String) As List(Of String)
        Dim rowCounter As Integer
        Dim settingsFilePath As String
        Dim keys As List(Of String) = New List(Of String)
        Dim settingsData As DataSet = New DataSet
        Dim srcRows() As DataRow
        Dim row As DataRow


        Try
            settingsFilePath = String.Empty
            ' The settings file is read from AppDataPath, so AppDataPath must be set before this
            ' call; a missing file returns an empty list.
            settingsFilePath = Path.Combine(AppDataPath, "applicationsettings.xml")

            If File.Exists(settingsFilePath) Then
                settingsData.ReadXml(settingsFilePath)
                ' The table is chosen by product name and the rows by the Report column, with
                ' apostrophes doubled for the filter. A missing product table raises an error that
                ' is logged, and an empty list is returned.
                srcRows = settingsData.Tables(Productname).Select("[Report]='" & Replace(reportName, "'", "''") & "'")

                If srcRows.Length > 0 Then
                    For Each row In srcRows
                        ' Columns from index 2 onward hold key names and the first two columns are
                        ' not keys. Every matching row adds its keys, so repeated report rows add
                        ' repeated keys.
                        For rowCounter = 2 To row.ItemArray.Length - 1
                            keys.Add(row.Item(rowCounter).ToString)
                        Next
                    Next
                End If
            End If

        Catch exc As Exception
            WriteToLog(Err().Number, Err().Description, ClassName, "GetPrimarykeysFromSettingsFile")
        Finally
            settingsData = Nothing
        End Try

        GetPrimarykeys = keys
    End Function

    ''' <summary>
    ''' Compare the given inputs.
    ''' </summary>
    ''' <param name="strReportName"></param>
    ''' <param name="strReferencefile"></param>
    ''' <param name="strTargetFile"></param>
    ''' <param name="lstPrimaryKeys"></param>
    ''' <param name="strAppDataPath"></param>
    ''' <param name="dsResults"></param>
    ''' <param name="strComparedResource"></param>
    ''' <remarks></remarks>
    Public Function CompareGivenInputs(ByVal strReportName As String, ByVal strReferencefile As String, ByVal strTargetFile As String, ByVal lstPrimaryKeys As List(Of String), ByVal strAppDataPath As String, ByRef dsResults As DataSet, Optional ByVal strComparedResource As String = RESOURCE) As Boolean
        Try
            ' Clear removes the rows from a previous run but keeps the tables themselves.
            ComparedDataset.Clear()
            PrimaryKeys.Clear()
            PrimaryKeys = lstPrimaryKeys
            AppDataPath = strAppDataPath

            AbsoluteReferenceFile = strReferencefile
            AbsoluteTargetFile = strTargetFile
            ComparedResource = strComparedResource


            'processing the reference file
            ProcessedReferenceFile = PrepareProcessedFile(AppDataPath, AbsoluteReferenceFile, strReportName, REF_ID, 0)
            'processing the compared file
            ProcessedComparedFile = PrepareProcessedFile(AppDataPath, AbsoluteTargetFile, strReportName, COMP_ID, 0)

            'Start comparison

            If PrepareComparedFile() Then
                ' Only a non-empty result goes through null substitution. The function's return
                ' value is assigned only here, so every other path returns False.
                If HasCompareData(OutPutFilePath) Then
                    'adding the compared output file to delete list
                    AddResultFiles(OutPutFilePath)
                    CompareGivenInputs = ProcessComparedFileForNullValueSubstitution()

                End If
                ' Queued again after substitution because WriteToCsv may have moved OutPutFilePath
                ' to a numbered copy; AddResultFiles ignores a repeated path.
                AddResultFiles(OutPutFilePath)
                'deleting the processed reference file
                DeleteProcessedFiles()
            End If

            ' All three filters read OutPutFilePath, so they must run before DeleteResultFiles
            ' removes it; Modified runs first.
            FilterData(ComparisonType.Modified, OutPutFilePath)
            FilterData(ComparisonType.Added, OutPutFilePath)
            FilterData(ComparisonType.Deleted, OutPutFilePath)

            'Deleting the compared output file
            DeleteResultFiles(FilesToDeleteList)

            ' dsResults refers to the module's ComparedDataset itself rather than a copy, so the
            ' next comparison clears what the caller holds.
            dsResults = ComparedDataset

        Catch exc As Exception
            WriteToLog(Err().Number, Err().Description, ClassName, "CompareGivenInputs")
        End Try

    End Function

    ''' <summary>
    ''' Values 0 to 2 match the integers that FilterData passes to CollectComparedData; Summary and
    ''' AllTypes have no case in this module's filters.
    ''' </summary>
    Public Enum ComparisonType
        Added = 0
        Deleted = 1
        Modified = 2
        Summary = 3
        AllTypes = 4
    End Enum

End Module
End Namespace
