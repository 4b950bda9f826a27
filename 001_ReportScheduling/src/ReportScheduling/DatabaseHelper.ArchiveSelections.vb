' Stores and restores, for each main item, a list of chosen sub item names in XML files in the
' application folder, and reapplies saved names as check marks in ListView controls. The save
' methods read the whole file into a DataSet, build one row holding the main item, the sub item
' count and then each sub item, merge or replace it, and write the whole file back. The
' GetPrevious methods read the same file and filter by main item. Reference and report selections
' share one file in two tables; compared selections use their own file. Every method swallows its
' exceptions, so failures surface only as an unchanged file, an unchanged list or a False result.
Option Strict Off
Option Explicit On
Imports NTFSAuditorManager.cGlobClass
Imports NTFSAuditorManager
Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorCommon
Imports Pelvera.DirectoryServices
Imports Microsoft.Win32
Imports NTFSAuditorDomainScanner
Namespace ReportScheduling
Partial Module DatabaseHelper
    ''' <summary>
    ''' Adds or replaces the selection row for mainitem in the Selecteddetails table of
    ''' ReferenceSelecteddetails.xml. With IsPresentAlready False, a new row is merged in beside any
    ''' existing rows for the same main item, so repeated saves accumulate rows that
    ''' GetPreviousSelectedItems later concatenates; an empty subitems list then changes nothing.
    ''' With True, every row for mainitem is removed and the file rewritten first, then a new row is
    ''' added only when subitems is non-empty, so passing an empty list clears that main item's
    ''' selection.
    ''' </summary>
    Public Sub SaveSelectedItems(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)
        Dim datas As DataSet = New DataSet("ReferenceSelection")
        Dim selectionTable As DataTable = New DataTable("Selecteddetails")
        Dim dr As DataRow
        Dim subcount, count As Integer
        Dim rowFilter As String
        Dim matchingRows As DataRow()
        Dim matchingRow, newRow As DataRow
        Dim itemNumber, itemIndex As Integer
        Dim ex As Exception
        Try
            If Not IsPresentAlready = True Then
                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()
                    ' ReadXml infers the stored schema from the file; selectionTable is a separate
                    ' fresh table that only joins the data set at the add or merge below.
                    datas.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                    If Not selectionTable.Columns.Contains("mainitem") = True Then
                        selectionTable.Columns.Add("mainitem")
                    End If
                    If Not selectionTable.Columns.Contains("itemcount") = True Then
                        selectionTable.Columns.Add("itemcount")
                    End If
                    ' Column names are offset by one from their positions: for three sub items the
                    ' loop adds selecteditem2, selecteditem3 and selecteditem4, which sit at
                    ' positions 2 to 4 after mainitem and itemcount. Rows are filled and read by
                    ' position, not by these names.
                    For count = 1 To subitems.Count
                        If Not selectionTable.Columns.Contains("selecteditem" + (count + 1).ToString()) = True Then
                            selectionTable.Columns.Add("selecteditem" + (count + 1).ToString())
                        End If
                    Next
                    dr = selectionTable.NewRow()
                    dr(0) = mainitem
                    ' Columns are added without a type, so the count is stored as text; readers
                    ' convert it back to Integer under Option Strict Off.
                    dr(1) = subitems.Count
                    For subcount = 0 To subitems.Count - 1
                        dr(subcount + 2) = subitems(subcount).ToString()
                    Next
                    selectionTable.Rows.Add(dr)
                    dr = Nothing
                    ' If the file held no Selecteddetails table, the new table is added whole.
                    ' Otherwise Merge appends the row, because neither table has a primary key,
                    ' and adds any selecteditem columns the stored table lacks; older, shorter
                    ' rows are left empty in those columns.
                    If datas.Tables.Contains(selectionTable.TableName) = False Then
                        datas.Tables.Add(selectionTable)
                    Else
                        datas.Merge(selectionTable)
                    End If
                    ' The whole data set is written back, so any other tables read from the file,
                    ' such as SelectedReportdetails, are kept.
                    datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            Else

                rowFilter = String.Empty
                ' This path expects the file to already contain a Selecteddetails table; when it
                ' does not, the lookup below throws, and the catch ends the call with nothing
                ' saved.
                datas.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))

                ' Quotes are doubled for the filter syntax, so a main item a'b becomes [mainitem]
                ' ='a''b'.
                rowFilter = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"
                matchingRows = datas.Tables("Selecteddetails").[Select](rowFilter)
                For Each matchingRow In matchingRows
                    ' Rows are removed from the array that Select returned, not while the table's
                    ' own Rows collection is being enumerated.
                    datas.Tables("Selecteddetails").Rows.Remove(matchingRow)
                Next
                ' The file is written after the removal and before any new row is built, so an
                ' empty subitems list leaves the main item with no stored rows.
                datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))

                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()

                    If Not selectionTable.Columns.Contains("mainitem") = True Then
                        selectionTable.Columns.Add("mainitem")
                    End If
                    If Not selectionTable.Columns.Contains("itemcount") = True Then
                        selectionTable.Columns.Add("itemcount")
                    End If
                    For itemNumber = 1 To subitems.Count
                        If Not selectionTable.Columns.Contains("selecteditem" + (itemNumber + 1).ToString()) = True Then
                            selectionTable.Columns.Add("selecteditem" + (itemNumber + 1).ToString())
                        End If
                    Next
                    newRow = selectionTable.NewRow()
                    newRow(0) = mainitem
                    newRow(1) = subitems.Count
                    For itemIndex = 0 To subitems.Count - 1
                        newRow(itemIndex + 2) = subitems(itemIndex).ToString
                    Next
                    selectionTable.Rows.Add(newRow)
                    newRow = Nothing
                    ' After the removal the stored table still exists, so the new row normally
                    ' goes through Merge here.
                    If datas.Tables.Contains(selectionTable.TableName) = False Then
                        datas.Tables.Add(selectionTable)
                    Else
                        datas.Merge(selectionTable)
                    End If
                    datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            End If
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Appends to selecteditems, without clearing it, the sub items of every Selecteddetails row
    ''' whose mainitem matches, in stored order. itemcount decides how many positional columns to
    ''' read, so extra columns that exist only because other rows are longer are ignored. Example: a
    ''' row ("D:\Share", "2", "x", "y") adds x and then y. A missing file or table leaves the list
    ''' as it was.
    ''' </summary>
    Public Sub GetPreviousSelectedItems(ByVal mainitem As String, ByRef selecteditems As List(Of String))
        Dim SelectionsFromXml As DataSet = New DataSet("ReferenceSelection")
        Dim selectcriteria As String = String.Empty
        Dim count As Integer
        Dim no As Integer
        Dim dr As DataRow
        Dim ex As Exception
        Dim getrows As DataRow()
        Try
            SelectionsFromXml.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            selectcriteria = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"
            getrows = SelectionsFromXml.Tables("Selecteddetails").[Select](selectcriteria)
            For Each dr In getrows
                ' Option Strict Off converts the text count to Integer; a non-numeric value throws
                ' and stops reading the remaining rows.
                count = dr(1).ToString
                For no = 0 To count - 1
                    selecteditems.Add(dr(no + 2).ToString())
                Next
            Next
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Same reading logic as GetPreviousSelectedItems, but over the SelectedReportdetails table,
    ''' which SaveSelectedItemsbyreports writes into the same reference file.
    ''' </summary>
    Public Sub GetPreviousSelectedReportItems(ByVal mainitem As String, ByRef selecteditems As List(Of String))
        Dim SelectionsFromXml As DataSet = New DataSet("ReferenceReportSelection")
        Dim selectcriteria As String = String.Empty
        Dim count As Integer
        Dim no As Integer
        Dim dr As DataRow
        Dim ex As Exception
        Dim getrows As DataRow()
        Try
            SelectionsFromXml.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            selectcriteria = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"
            getrows = SelectionsFromXml.Tables("SelectedReportdetails").[Select](selectcriteria)
            For Each dr In getrows
                count = dr(1).ToString
                For no = 0 To count - 1
                    selecteditems.Add(dr(no + 2).ToString())
                Next
            Next
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Checks each list item whose Text equals a saved name exactly, using an ordinal,
    ''' case-sensitive comparison. It never unchecks anything, so items that are already checked
    ''' stay checked. The work is the saved count times the list item count.
    ''' </summary>
    Public Sub SelectPreviousItems(ByVal items As List(Of String), ByVal displayarea As ListView)
        Dim savedItem As String
        Dim listItem As ListViewItem
        Dim ex As Exception
        Try
            For Each savedItem In items
                For Each listItem In displayarea.Items
                    If String.Equals(savedItem, listItem.Text) Then
                        listItem.Checked = True
                    End If
                Next
            Next
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same exact comparison as SelectPreviousItems and walks every item in
    ''' displayarea.Items.
    ''' </summary>
    Public Sub SelectPreviousItemsbygroup(ByVal items As List(Of String), ByVal displayarea As ListView, ByVal groupname As ListViewGroup)
        Dim savedItem As String
        Dim listItem As ListViewItem
        Dim ex As Exception
        Try
            For Each savedItem In items
                For Each listItem In displayarea.Items
                    If String.Equals(savedItem, listItem.Text) Then
                        listItem.Checked = True
                    End If
                Next
            Next
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Clears grp and then fills it with distinct root categories, one lookup for each row in the
    ''' first table of the export settings file. Each row's second column is passed to
    ''' GetRootCategoryForStandardReports, and whatever rootgroup holds after that call is added
    ''' once.
    ''' </summary>
    Public Sub GetArchiveRootCategory(ByRef grp As List(Of String))
        Dim ds As New DataSet("Test")
        Dim path As String = String.Empty
        Dim settingsRows As DataRow()
        Dim dr As DataRow
        Dim rootgroup As String
        Dim ex As Exception
        Try
            grp.Clear()
            ds.ReadXml(NTFSAuditorCommon.mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            settingsRows = ds.Tables(0).[Select]()

            For Each dr In settingsRows
                ' The reset means that a row for which the call leaves rootgroup untouched
                ' contributes an empty string, which is added at most once.
                rootgroup = String.Empty
                GetRootCategoryForStandardReports(dr(1).ToString, rootgroup)
                If Not grp.Contains(rootgroup) Then
                    grp.Add(rootgroup)
                End If
            Next

        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Clears grp and then fills it with the distinct second-column values of the export settings
    ''' file's first table, in first-seen order.
    ''' </summary>
    Public Sub GetArchiveReports(ByRef grp As List(Of String))
        Dim ds As New DataSet("Test")
        Dim path As String = String.Empty
        Dim settingsRows As DataRow()
        Dim dr As DataRow
        Dim rootgroup As String
        Dim ex As Exception
        Try
            grp.Clear()
            ds.ReadXml(NTFSAuditorCommon.mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            settingsRows = ds.Tables(0).[Select]()

            For Each dr In settingsRows
                rootgroup = String.Empty
                If Not grp.Contains(dr(1).ToString) Then
                    grp.Add(dr(1).ToString)
                End If
            Next

        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Report counterpart of SaveSelectedItems, with the same add and replace rules. It works on
    ''' the SelectedReportdetails table inside ReferenceSelecteddetails.xml, so reference and report
    ''' selections are kept in one file and each save preserves the other table.
    ''' </summary>
    Public Sub SaveSelectedItemsbyreports(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)
        Dim datas As DataSet = New DataSet("ReferenceReportSelection")
        Dim selectionTable As DataTable = New DataTable("SelectedReportdetails")
        Dim dr As DataRow
        Dim subcount, count As Integer
        Dim rowFilter As String
        Dim matchingRows As DataRow()
        Dim matchingRow, newRow As DataRow
        Dim itemNumber, itemIndex As Integer
        Dim ex As Exception
        Try
            If Not IsPresentAlready = True Then
                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()
                    datas.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                    If Not selectionTable.Columns.Contains("mainitem") = True Then
                        selectionTable.Columns.Add("mainitem")
                    End If
                    If Not selectionTable.Columns.Contains("itemcount") = True Then
                        selectionTable.Columns.Add("itemcount")
                    End If
                    For count = 1 To subitems.Count
                        If Not selectionTable.Columns.Contains("selecteditem" + (count + 1).ToString()) = True Then
                            selectionTable.Columns.Add("selecteditem" + (count + 1).ToString())
                        End If
                    Next
                    dr = selectionTable.NewRow()
                    dr(0) = mainitem
                    dr(1) = subitems.Count
                    For subcount = 0 To subitems.Count - 1
                        dr(subcount + 2) = subitems(subcount).ToString()
                    Next
                    selectionTable.Rows.Add(dr)
                    dr = Nothing
                    If datas.Tables.Contains(selectionTable.TableName) = False Then
                        datas.Tables.Add(selectionTable)
                    Else
                        datas.Merge(selectionTable)
                    End If
                    datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            Else

                rowFilter = String.Empty
                datas.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))

                rowFilter = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"
                ' As in SaveSelectedItems, this replace path expects SelectedReportdetails to
                ' already exist in the file.
                matchingRows = datas.Tables("SelectedReportdetails").[Select](rowFilter)
                For Each matchingRow In matchingRows
                    datas.Tables("SelectedReportdetails").Rows.Remove(matchingRow)
                Next
                datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))

                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()

                    If Not selectionTable.Columns.Contains("mainitem") = True Then
                        selectionTable.Columns.Add("mainitem")
                    End If
                    If Not selectionTable.Columns.Contains("itemcount") = True Then
                        selectionTable.Columns.Add("itemcount")
                    End If
                    For itemNumber = 1 To subitems.Count
                        If Not selectionTable.Columns.Contains("selecteditem" + (itemNumber + 1).ToString()) = True Then
                            selectionTable.Columns.Add("selecteditem" + (itemNumber + 1).ToString())
                        End If
                    Next
                    newRow = selectionTable.NewRow()
                    newRow(0) = mainitem
                    newRow(1) = subitems.Count
                    For itemIndex = 0 To subitems.Count - 1
                        newRow(itemIndex + 2) = subitems(itemIndex).ToString
                    Next
                    selectionTable.Rows.Add(newRow)
                    newRow = Nothing
                    If datas.Tables.Contains(selectionTable.TableName) = False Then
                        datas.Tables.Add(selectionTable)
                    Else
                        datas.Merge(selectionTable)
                    End If
                    datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            End If
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Writes an empty data set to ComparedSelecteddetails.xml when the file is absent, so later
    ''' ReadXml calls have a file to open. An existing file is left untouched.
    ''' </summary>
    Public Sub CheckCreateTempFileForCompared()
        Dim d As New DataSet("ComparedSelection")
        Try
            If Not System.IO.File.Exists(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml")) Then
                d.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Compared counterpart of SaveSelectedItems, with the same add and replace rules, the same
    ''' positional columns and the same merge behaviour. It works on the Selecteddetails table in
    ''' ComparedSelecteddetails.xml, which is kept apart from the reference file.
    ''' </summary>
    Public Sub SaveSelectedItems_Compared(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)
        Dim datas As DataSet = New DataSet("ComparedSelection")
        Dim selectionTable As DataTable = New DataTable("Selecteddetails")
        Dim dr As DataRow
        Dim subcount, count As Integer
        Dim rowFilter As String
        Dim matchingRows As DataRow()
        Dim matchingRow, newRow As DataRow
        Dim itemNumber, itemIndex As Integer
        Dim ex As Exception
        Try
            If Not IsPresentAlready = True Then
                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForCompared()
                    datas.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                    If Not selectionTable.Columns.Contains("mainitem") = True Then
                        selectionTable.Columns.Add("mainitem")
                    End If
                    If Not selectionTable.Columns.Contains("itemcount") = True Then
                        selectionTable.Columns.Add("itemcount")
                    End If
                    For count = 1 To subitems.Count
                        If Not selectionTable.Columns.Contains("selecteditem" + (count + 1).ToString()) = True Then
                            selectionTable.Columns.Add("selecteditem" + (count + 1).ToString())
                        End If
                    Next
                    dr = selectionTable.NewRow()
                    dr(0) = mainitem
                    dr(1) = subitems.Count
                    For subcount = 0 To subitems.Count - 1
                        dr(subcount + 2) = subitems(subcount).ToString()
                    Next
                    selectionTable.Rows.Add(dr)
                    dr = Nothing
                    If datas.Tables.Contains(selectionTable.TableName) = False Then
                        datas.Tables.Add(selectionTable)
                    Else
                        datas.Merge(selectionTable)
                    End If
                    datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                End If
            Else

                rowFilter = String.Empty
                datas.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))

                rowFilter = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"
                ' This replace path expects the compared file to already contain Selecteddetails;
                ' when it does not, the lookup throws and nothing is saved.
                matchingRows = datas.Tables("Selecteddetails").[Select](rowFilter)
                For Each matchingRow In matchingRows
                    datas.Tables("Selecteddetails").Rows.Remove(matchingRow)
                Next
                datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))

                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()

                    If Not selectionTable.Columns.Contains("mainitem") = True Then
                        selectionTable.Columns.Add("mainitem")
                    End If
                    If Not selectionTable.Columns.Contains("itemcount") = True Then
                        selectionTable.Columns.Add("itemcount")
                    End If
                    For itemNumber = 1 To subitems.Count
                        If Not selectionTable.Columns.Contains("selecteditem" + (itemNumber + 1).ToString()) = True Then
                            selectionTable.Columns.Add("selecteditem" + (itemNumber + 1).ToString())
                        End If
                    Next
                    newRow = selectionTable.NewRow()
                    newRow(0) = mainitem
                    newRow(1) = subitems.Count
                    For itemIndex = 0 To subitems.Count - 1
                        newRow(itemIndex + 2) = subitems(itemIndex).ToString
                    Next
                    selectionTable.Rows.Add(newRow)
                    newRow = Nothing
                    If datas.Tables.Contains(selectionTable.TableName) = False Then
                        datas.Tables.Add(selectionTable)
                    Else
                        datas.Merge(selectionTable)
                    End If
                    datas.WriteXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                End If
            End If
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the compared file holds at least one Selecteddetails row for mainitem. It
    ''' returns False when there is no match, when the file has no tables, or when reading fails.
    ''' </summary>
    Public Function IsAlreadySelected_Compared(ByVal mainitem As String) As Boolean
        Dim SelectionsFromXml As New DataSet("ComparedSelection")
        Dim selectcriteria As String = String.Empty
        Dim isSelected As Boolean = False
        Dim matchingRows As DataRow()
        Dim dr As DataRow
        Dim ex As Exception
        Try
            SelectionsFromXml.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            selectcriteria = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"
            ' The table count check covers a file that was read without any tables, for example
            ' before the first save, so no lookup is made on a missing table.
            If SelectionsFromXml.Tables.Count > 0 Then
                matchingRows = SelectionsFromXml.Tables("Selecteddetails").[Select](selectcriteria)
                ' Any matching row sets the flag, so the result is the same as testing for a
                ' non-empty array.
                For Each dr In matchingRows
                    isSelected = True
                Next
                If Not isSelected Then
                    isSelected = False
                End If
            End If
        Catch ex
        End Try
        Return isSelected
    End Function
    ''' <summary>
    ''' Same reading logic as GetPreviousSelectedItems, but against ComparedSelecteddetails.xml. It
    ''' appends to the list without clearing it and leaves the list unchanged on any failure.
    ''' </summary>
    Public Sub GetPreviousSelectedItems_Compared(ByVal mainitem As String, ByRef selecteditems As List(Of String))
        Dim SelectionsFromXml As DataSet = New DataSet("ComparedSelection")
        Dim selectcriteria As String = String.Empty
        Dim count As Integer
        Dim no As Integer
        Dim dr As DataRow
        Dim ex As Exception
        Dim getrows As DataRow()
        Try
            SelectionsFromXml.ReadXml(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            selectcriteria = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"
            getrows = SelectionsFromXml.Tables("Selecteddetails").[Select](selectcriteria)
            For Each dr In getrows
                count = dr(1).ToString
                For no = 0 To count - 1
                    selecteditems.Add(dr(no + 2).ToString())
                Next
            Next
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Appends to grp, without clearing it, the names without extension of the .csv files directly
    ''' in path, not in subfolders, skipping names already present. A missing folder leaves grp
    ''' unchanged.
    ''' </summary>
    Public Sub LoadFiles(ByVal path As String, ByRef grp As List(Of String))
        Dim fil As String
        Dim ex As Exception
        Try
            If System.IO.Directory.Exists(path) Then
                ' Under the usual .NET rule for three-letter extension patterns, "*.csv" also
                ' matches longer extensions that begin with csv.
                For Each fil In System.IO.Directory.GetFiles(path, "*.csv")
                    If Not grp.Contains(System.IO.Path.GetFileNameWithoutExtension(fil)) Then
                        grp.Add(System.IO.Path.GetFileNameWithoutExtension(fil))
                    End If
                Next
            End If
        Catch ex
        End Try
    End Sub
End Module
End Namespace
