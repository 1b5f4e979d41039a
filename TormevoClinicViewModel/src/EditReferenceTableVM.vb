Imports Tormevo.Common.Logging
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Entity
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Edits the rows of one reference table in a popup. Each column of the selected row is wrapped
''' in a DataColumnWrapper whose edits are written straight back to the DataRow; locked rows and
''' static tables stay read-only.
''' </summary>
Public Class EditReferenceTableVM
    Inherits ViewModelBase

#Region " Private Variables "

    Private m_CurrentReferenceTable As ReferenceTable
    Private m_ItemList As DataTable
    Private WithEvents m_CurrentReferenceTableRowWrapper As ObservableCollection(Of DataColumnWrapper)
    Private m_CurrentItem As DataRowView
    Private m_IsShowEditReferenceTablePopup As Boolean
    Private m_TableColumnSchemaInformation As DataTable
    Private m_IsLoading As Boolean
    Private m_ReferenceTableData As DataSet
    Private m_TableName As String

#End Region

    Sub New()
        MyBase.New()
        Me.ListenforErrorChanges = True
        HelpLink = Help.Edit_Reference_Tables
        ReferenceTables = ReferenceTable.GetReferenceTables()
        If ReferenceTables.Count > 0 Then SelectedReferenceTable = ReferenceTables(0)
    End Sub

    ''' <summary>The reference tables to choose from.</summary>
    Public ReadOnly Property ReferenceTables As List(Of ReferenceTable)

    ''' <summary>The table chosen to edit: it becomes the current table and its records are loaded, as the save's reload does.</summary>
    Public Property SelectedReferenceTable As ReferenceTable
        Get
            Return CurrentReferenceTable
        End Get
        Set(value As ReferenceTable)
            CurrentReferenceTable = value
            TableName = value.TableName
            ItemList = ReferenceTable.GetRecordsForTable(TableName)
            RaisePropertyChanged("SelectedReferenceTable", "PageIsReadOnly", "IsAddNewEnabled")
        End Set
    End Property

#Region " Public Members "
    Public Property CurrentReferenceTable As ReferenceTable
        Get
            Return Me.m_CurrentReferenceTable
        End Get
        Set(value As ReferenceTable)
            Me.m_CurrentReferenceTable = value
            RaisePropertyChanged("CurrentReferenceTable")
        End Set
    End Property

    Public Property ItemList As DataTable
        Get
            Return Me.m_ItemList
        End Get
        Set(value As DataTable)
            Me.m_ItemList = value
            RaisePropertyChanged("ItemList")
        End Set
    End Property

    ''' <summary>
    ''' CurrentReferenceTableRowWrapper contains ColumnName and ColumnValue of the specific selected record.
    ''' </summary>
    Public Property CurrentReferenceTableRowWrapper As ObservableCollection(Of DataColumnWrapper)
        Get
            Return Me.m_CurrentReferenceTableRowWrapper
        End Get
        Set(value As ObservableCollection(Of DataColumnWrapper))
            Me.m_CurrentReferenceTableRowWrapper = value
            ' Setting the wrapper list copies its values into CurrentItem, so it must be built
            ' from that same row.
            SetCurrentItem(value)
        End Set
    End Property

    Public Property CurrentItem As DataRowView
        Get
            Return Me.m_CurrentItem
        End Get
        Set(value As DataRowView)
            ' Validation is skipped when nothing was selected yet or when the previous row has
            ' been detached, e.g. a discarded new row.
            If Me.m_CurrentItem IsNot Nothing AndAlso Not Me.m_CurrentItem.Row.RowState = DataRowState.Detached Then
                If ValidateCurrentItem() Then
                    Me.m_CurrentItem = value
                    ' Writes the backing field rather than the property, so SetCurrentItem
                    ' does not run and the old row's wrapper values are never copied into the
                    ' newly selected row.
                    Me.m_CurrentReferenceTableRowWrapper = RefreshCurrentItem(m_CurrentItem)
                Else
                    'Validation error exists, the user would like to move to a different item discarding the changes made 
                    ShowMessageBox("Do you want to discard the changes and move to the selected item?", "Discard Changes",
                                   MessageBoxButton.YesNo, MessageBoxImage.Question, value, AddressOf ConfirmDiscard, False, False)
                    ' Returning without raising CurrentItem leaves the selection on the
                    ' invalid row; ConfirmDiscard either moves on or restores the view's
                    ' position.
                    Return
                End If
            Else
                'Move to the selected item
                Me.m_CurrentItem = value
                Me.m_CurrentReferenceTableRowWrapper = RefreshCurrentItem(m_CurrentItem)
            End If
            RaisePropertyChanged("CurrentItem")
            RaisePropertyChanged("CurrentReferenceTableRowWrapper")
            RaisePropertyChanged("IsSelectedItemStatic")
        End Set
    End Property

    Public Property ReferenceTableData As DataSet
        Get
            Return Me.m_ReferenceTableData
        End Get
        Set(value As DataSet)
            Me.m_ReferenceTableData = value
            RaisePropertyChanged("ReferenceTableData")
        End Set
    End Property

    Public Property TableName As String
        Get
            Return Me.m_TableName
        End Get
        Set(value As String)
            Me.m_TableName = value
            RaisePropertyChanged("TableName")
        End Set
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' CurrentReferenceTable must be set before this is read, as the read-only check
            ' depends on its IsStatic flag.
            Return SecurityManager.IsReadOnly(70018, CurrentReferenceTable.IsStatic)
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
            m_PageIsReadOnly = value
            Me.RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    Public Property IsShowEditReferenceTablePopup As Boolean
        Get
            Return Me.m_IsShowEditReferenceTablePopup
        End Get
        Set(value As Boolean)
            Me.m_IsShowEditReferenceTablePopup = value
            RaisePropertyChanged("IsShowEditReferenceTablePopup")
        End Set
    End Property

    Public ReadOnly Property IsAddNewEnabled As Boolean
        Get
            If PageIsReadOnly Then
                Return False
            Else
                Return CurrentReferenceTable.IsAllowAdd
            End If
        End Get
    End Property

    Public Property TableColumnSchemaInformation As DataTable
        Get
            Return Me.m_TableColumnSchemaInformation
        End Get
        Set(value As DataTable)
            Me.m_TableColumnSchemaInformation = value
            RaisePropertyChanged("TableColumnSchemaInformation")
        End Set
    End Property

    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Merges page-level errors with each column's errors; CanAddOrSave disables Save
            ' and New while any of them exist.
            Dim lst = MyBase.ValidationErrors
            If CurrentReferenceTableRowWrapper IsNot Nothing Then
                For Each wr In CurrentReferenceTableRowWrapper
                    lst = lst.Concat(wr.ValidationErrors)
                Next
            End If
            Return lst
        End Get
    End Property

    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty
        End Get
        Set(value As Boolean)
            'Modifications never allowed for system/required tables
            If Me.CurrentReferenceTable.IsStatic Then
                MyBase.PageIsDirty = False
            Else
                MyBase.PageIsDirty = value
            End If
        End Set
    End Property

    Public Property IsLoading As Boolean
        Get
            Return Me.m_IsLoading
        End Get
        Set(value As Boolean)
            Me.m_IsLoading = value
            RaisePropertyChanged("IsLoading")
        End Set
    End Property


    Public ReadOnly Property IsSelectedItemStatic As Boolean
        Get
            ' ItemList must be set before binding; an empty table reports no locked selection
            ' without checking CurrentItem.
            If ItemList.Rows.Count = 0 Then
                Return False
            End If
            Return IsReferenceTableRecordStatic(CurrentItem)
        End Get
    End Property

#End Region


#Region "Private Methods"

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Static tables cannot be modified, so there is nothing to save and the popup just
        ' closes.
        If Me.CurrentReferenceTable.IsStatic Then
            Me.IsShowEditReferenceTablePopup = False
            Return
        End If
        'If the page is dirty then the user will be asked if he wants to save the changes, else it will close the popup.
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Save Changes?",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirm, False)
        Else
            'No Changes made, hence closing the Popup
            Me.IsShowEditReferenceTablePopup = False
        End If
    End Sub

    Private Sub OnAddNew(param As Object)
        If ValidateCurrentItem() Then
            Dim nr As DataRow = Me.ItemList.NewRow()
            If nr.Table.Columns.Contains(DataColumnWrapper.LastModifiedByAppUserID) Then nr(DataColumnWrapper.LastModifiedByAppUserID) = AppUser.LoggedInUser.ID
            If nr.Table.Columns.Contains(DataColumnWrapper.LastModifiedDate) Then nr(DataColumnWrapper.LastModifiedDate) = TormevoDateTime.Now
            If nr.Table.Columns.Contains(DataColumnWrapper.CreatedByAppUserID) Then nr(DataColumnWrapper.CreatedByAppUserID) = AppUser.LoggedInUser.ID
            If nr.Table.Columns.Contains(DataColumnWrapper.CreatedDate) Then nr(DataColumnWrapper.CreatedDate) = TormevoDateTime.Now
            For Each col As DataColumn In nr.Table.Columns
                ' Boolean columns start as False rather than DBNull, which is why they are
                ' never treated as required.
                If col.DataType Is GetType(Boolean) Then
                    nr(col.ColumnName) = False
                End If
            Next
            Me.ItemList.Rows.Add(nr)
            ' Assigning through the property builds the column wrappers for the new row; the
            ' current item was already validated above.
            Me.CurrentItem = ItemList.DefaultView(ItemList.DefaultView.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Listen to the property changed event of CurrentReferenceTableRowWrapper and update the column value 
    ''' Updates the current column property
    ''' </summary>
    ''' <param name="sender">The changed DataColumnWrapper</param>
    ''' <param name="e">The event arguements</param>
    ''' <remarks></remarks>
    Public Sub CurrentReferenceTableRowWrapperItemChanged(sender As Object, e As PropertyChangedEventArgs)
        ' These two properties only drive the dropdown display, so they must not write to the
        ' row or mark the page dirty.
        If e.PropertyName <> "ShowForeignRecordDropDown" And e.PropertyName <> "IsForeignRecordsLoading" Then
            Dim dc As DataColumnWrapper = DirectCast(sender, DataColumnWrapper)
            SetCurrentColumn(dc)
        End If
    End Sub

    ''' <summary>
    ''' Listen to the ForeignKeyValueChanged event of CurrentReferenceTableRowWrapper and update the foreign key column value 
    ''' Updates the current column property
    ''' </summary>
    ''' <param name="sender">The changed DataColumnWrapper</param>
    ''' <param name="e">The event arguements</param>
    ''' <remarks></remarks>
    Public Sub ForeignKeyValueChanged(sender As Object, e As PropertyChangedEventArgs)
        SetCurrentColumn(DirectCast(sender, DataColumnWrapper))
        RaisePropertyChanged("CurrentReferenceTableRowWrapper")
    End Sub

    Private Sub OnSave(param As Object)
        Dim IsValid As Boolean = ValidateCurrentItem()
        If IsValid Then
            ' Renumbering happens before persisting so the saved rows carry the contiguous
            ' order.
            UpdateDisplayOrder()
            'Saves the changes to database
            ReferenceTable.PersistReferenceTableData(ItemList)
            'Updates the Current Item list
            ItemList = ReferenceTable.GetRecordsForTable(TableName)
            'Considers the save completed and send the saved table details to message post and reset the page dirty
            Configuration.Current.RequestRefreshLookup(ItemList.TableName)
            PostStatusMessage(String.Format(StringTable.ReferenceTable.SaveSuccessful, ItemList.TableName))
            ' Cleared after the save so closing the popup does not prompt for unsaved changes.
            Me.PageIsDirty = False
            IsShowEditReferenceTablePopup = False
        End If
    End Sub

    ''' <summary>
    ''' Handles the answer to the cancel confirmation: Yes saves, No discards the changes and closes the popup
    ''' </summary>
    ''' <param name="e">The messagebox button click result</param>
    Private Function OnCancelConfirm(e As MessageBoxButtonPressedEventArgs) As MessageBoxVM.AButtonPressedEventHandler
        ' If the save fails validation the popup stays open and the page stays dirty; Cancel
        ' leaves everything unchanged.
        If e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            PageIsDirty = False
            IsShowEditReferenceTablePopup = False
        End If
    End Function

    ''' <summary>
    ''' Validates all the columns of the current item
    ''' </summary>
    ''' <returns>True if all the columns are valid</returns>
    Private Function ValidateCurrentItem() As Boolean
        If CurrentReferenceTableRowWrapper Is Nothing Then
            Return True
        Else
            Dim isValid As Boolean = True
            For Each wr In CurrentReferenceTableRowWrapper
                ' Uses And rather than AndAlso so that every column's Validate runs and each
                ' invalid column shows its own error, not just the first one.
                isValid = isValid And wr.Validate()
            Next
            If Not isValid Then
                IsValidationErrorSummaryVisible = True
                RaisePropertyChanged("CurrentItem")
            Else
                IsValidationErrorSummaryVisible = False
            End If
            Return isValid
        End If
    End Function

    ''' <summary>
    ''' Ensures that only one formula supplier is marked as the CAP warehouse
    ''' </summary>
    Private Sub ValidateUniqueItem()
        If CurrentItem.Row.Table.TableName <> "FormulaSupplier" Then Return
        ' Counts across the whole list, so two suppliers flagged as warehouse raise the error
        ' no matter which row is being edited.
        Dim count As Integer = ItemList.AsEnumerable().Count(Function(p) p("IsCAPWarehouse").Equals(True))
        If count > 1 Then
            AddValidationError("CurrentItem", StringTable.Administration.UniqueIsCAPWarehouse, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
            RaisePropertyChanged("CurrentItem", "CurrentReferenceTableRowWrapper")
        Else
            ClearValidationErrors("CurrentItem")
        End If
    End Sub

    ''' <summary>
    ''' Allows the user to select the file 
    ''' </summary>
    ''' NOTE: We currently assume that the user is attempting to select an Image file, but this method was making our client code 
    ''' more generic and could be used to implement the Upload File feature in the future if circumstances changed.
    Private Sub OnSelectFile(ByVal param As Object)

        'This is for opening a standard Windows file explorer
        Dim ofd = New Microsoft.Win32.OpenFileDialog()
        ofd.Multiselect = False
        ofd.Filter = "JPG Image Files (.jpg)|*.jpg| PNG Image Files (.png)|*.png"

        ' The command parameter must name a column that has a wrapper; Single throws
        ' otherwise.
        Dim dc = CurrentReferenceTableRowWrapper.Where(Function(c) (c.ColumnName = param.ToString())).Take(1).Single
        If ofd.ShowDialog Then
            ' Clears the previous image error before trying the newly chosen file.
            dc.ClearValidationErrors("ColumnValue")

            Dim imgBytes = Tormevo.Framework.File.GetFileBytes(ofd.FileName)
            Dim b As Bitmap = Nothing
            Try

                'This line of code takes the bytes of the image and converts them to a bitmap.
                'If the conversion succeeds then the bytes become the column value else the validation message is shown
                b = New Bitmap(New MemoryStream(imgBytes))
                ClearValidationErrors("CurrentItem")
                dc.ColumnValue = imgBytes
            Catch ex As Exception
                ' Invalid image file may be selected
                AddValidationError("CurrentItem", StringTable.InvalidImageFileSelected, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                RaisePropertyChanged("CurrentItem", "CurrentReferenceTableRowWrapper")
            Finally
                If b IsNot Nothing Then
                    b.Dispose()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Confirms the deletion before actually unselecting the selected file by showing the message box to the user
    ''' </summary>
    ''' <param name="param">The file name to be unselected</param>
    ''' <remarks></remarks>
    Private Sub OnUnselectFile(ByVal param As Object)
        ShowMessageBox(StringTable.UnselectFile, "Unselect File?",
                       MessageBoxButton.YesNo, MessageBoxImage.Question, param, AddressOf UnSelectFile, False, False)
    End Sub


    ''' <summary>
    ''' Sets the Column value to null after the user previously selecting a file clicks on YES confirming to unselect the file
    ''' </summary>
    ''' <param name="e">The messagebox button click result</param>
    ''' <remarks></remarks>
    Private Sub UnSelectFile(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            Dim dc = CurrentReferenceTableRowWrapper.Where(Function(c) (c.ColumnName = e.PassedParameter.ToString())).Take(1).Single
            'Sets the Column value to null after the user previously selecting a file clicks on YES confirming to unselect the file
            dc.ColumnValue = Nothing
        End If
    End Sub

#End Region

#Region " Bubble Up bound Commands from View "

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, AddressOf CanAddOrSave)
        End Get
    End Property

    Public ReadOnly Property NewCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddNew, AddressOf CanAddOrSave)
        End Get
    End Property

    Public ReadOnly Property SelectFileCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectFile)
        End Get
    End Property

    Public ReadOnly Property UnSelectFileCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnUnselectFile)
        End Get
    End Property
#End Region

#Region " Tracing Current Item "

    ''' <summary>
    ''' Refresh the current item in the screen.
    ''' </summary>
    Private Function RefreshCurrentItem(drv As DataRowView) As ObservableCollection(Of DataColumnWrapper)
        ' While IsLoading is set, column writes do not mark the page dirty.
        IsLoading = True
        If drv Is Nothing Then
            'If the table has no rows to display then create empty list with the empty columns and no rows 
            IsLoading = False
            Return New ObservableCollection(Of DataColumnWrapper)
        End If
        Dim drwlst As New ObservableCollection(Of DataColumnWrapper)
        Dim drw As DataColumnWrapper
        For i = 0 To drv.Row.Table.Columns.Count - 1
            Dim col = drv.Row.Table.Columns(i)
            'Skip these columns
            If col.ColumnName.Equals("LastModifiedByUser") Or
               col.ColumnName.Equals("CreatedByUser") Then
                Continue For
            End If
            drw = New DataColumnWrapper
            'If column is a excluded column or hidden column then skip the column
            If (ReferenceTable.ExcludedColumns.IndexOf(col.ColumnName) > -1) Or (ReferenceTableVM.GetColumnNamesToHide(TableName).IndexOf(col.ColumnName) > -1) Then
                Continue For
            End If
            drw.ColumnName = col.ColumnName
            drw.ColumnValue = drv(i)
            drw.DataType = GetDataType(col)
            ' TableName must be set before CheckForForeignTableReference, which looks up
            ' foreign table mappings by source table name.
            drw.TableName = drv.Row.Table.TableName
            CheckForForeignTableReference(drw)

            If TableColumnSchemaInformation IsNot Nothing Then
                ' Boolean columns are never required because new rows default them to False.
                ' And does not short-circuit, so Boolean.Parse runs for every column: each
                ' displayed column needs an IS_NULLABLE schema value, or parsing fails.
                drw.IsRequired = (col.DataType IsNot GetType(Boolean)) And (Not Boolean.Parse(GetColumnSchemaValue(drw.ColumnName, DataColumnWrapper.IS_NULLABLE)))
                drw.ColumnDescription = GetColumnSchemaValue(drw.ColumnName, DataColumnWrapper.COLUMN_DESCRIPTION)
                If String.IsNullOrWhiteSpace(drw.ColumnDescription) Then
                    drw.ColumnDescription = "No additional information available"
                End If
                Dim maxLength As String = GetColumnSchemaValue(drw.ColumnName, DataColumnWrapper.CHARACTER_MAXIMUM_LENGTH)
                If String.IsNullOrEmpty(maxLength) Then
                    maxLength = GetColumnSchemaValue(drw.ColumnName, DataColumnWrapper.NUMERIC_PRECISION)
                End If
                ' A length of -1 is treated as no limit, so no MaxLength is applied.
                If (maxLength = "-1") Then
                    maxLength = String.Empty
                End If
                If (Not String.IsNullOrEmpty(maxLength)) Then
                    ' For decimal(5,2) the precision 5 becomes a MaxLength of 6, leaving room
                    ' for the point as in "123.45".
                    drw.MaxLength = CInt(maxLength)
                    If col.DataType Is GetType(Decimal) Then
                        '+1 Decimal point '.'
                        drw.MaxLength += 1
                    End If
                End If
            End If
            'If the column is foreign key then load the lookups and add them to the column
            If drw.IsForeignKey Then
                If drw.ForeignRecords Is Nothing Then
                    LoadForeignRecords(drw)
                End If
            End If
            ' Handlers are attached only after the wrapper is filled, so populating
            ' ColumnValue and the foreign record does not write back to the row or mark the
            ' page dirty.
            AddHandler drw.PropertyChanged, AddressOf CurrentReferenceTableRowWrapperItemChanged
            AddHandler drw.ForeignRecordChanged, AddressOf ForeignKeyValueChanged
            drwlst.Add(drw)
        Next
        IsLoading = False
        Return drwlst
    End Function

    Private Sub LoadForeignRecords(item As DataColumnWrapper)
        If Not item.ColumnName.EndsWith(ReferenceTable.IDColumnName) Then
            Return
        End If
        item.ForeignRecords = ReferenceTable.GetForeignTableRecords(item.ForeignTableName)
        If item.ForeignRecords IsNot Nothing Then
            If Not item.IsRequired Then
                Dim fakeRow As DataRow = item.ForeignRecords.NewRow
                For Each col As DataColumn In fakeRow.Table.Columns
                    fakeRow(col.ColumnName) = DBNull.Value
                Next
                item.ForeignRecords.Rows.InsertAt(fakeRow, 0)
            End If
            ' IDs are compared as strings, so a key value 5 matches a foreign row whose ID is
            ' 5 even when the two columns have different numeric types.
            item.SelectedForeignRecord = (From dr As DataRowView In item.ForeignRecords.DefaultView
                Where dr(ReferenceTable.IDColumnName).ToString = item.ColumnValue.ToString
                Take 1 Select dr).SingleOrDefault
        Else ' foreign table has no records
            ' With no foreign records the column is edited as a plain value instead of a
            ' dropdown.
            item.IsForeignKey = False
        End If
    End Sub


    'Updates the current row with the column values.
    Private Sub SetCurrentItem(value As ObservableCollection(Of DataColumnWrapper))
        For Each column In value
            'Ignores the CreatedBy, LastModifiedBy, LastModifiedDate, Logmaster system tracking fields
            If ReferenceTable.ExcludedColumns.IndexOf(column.ColumnName) >= 0 Then Continue For
            Me.CurrentItem(column.ColumnName) = column.ColumnValue
        Next
    End Sub


    ''' <summary>
    ''' Retrieves the Column Schema Property value of the required Column with Special Case
    ''' </summary>
    ''' <param name="columnName">The current column name</param>
    ''' <param name="propertyName">The property name from the column schema</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetColumnSchemaValue(ByVal columnName As String, ByVal propertyName As String) As String
        Dim returnValue As String = String.Empty
        For Each dr As DataRow In TableColumnSchemaInformation.Rows
            If dr(DataColumnWrapper.COLUMN_NAME).ToString() = columnName Then
                ' Returns the first schema row for the column that has a non-null value, or an
                ' empty string when none exists; "YES"/"NO" become "True"/"False" so callers
                ' can use Boolean.Parse.
                If Not dr(propertyName).Equals(DBNull.Value) Then
                    returnValue = dr(propertyName).ToString()
                    'Converts the "Yes"/"No" values to "True"/"False" assuming that the property defined is of Boolean type
                    Select Case returnValue
                        Case "YES"
                            returnValue = Boolean.TrueString
                        Case "NO"
                            returnValue = Boolean.FalseString
                    End Select
                    Exit For
                End If
            End If
        Next
        Return returnValue
    End Function


    ''' <summary>
    ''' To set the Status Icon based on the Page errors 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <returns>Return True if the Page is valid else False</returns>
    ''' <remarks></remarks>
    Private Function CanAddOrSave(ByVal sender As Object) As Boolean
        If ValidationErrors Is Nothing Then Return True
        Return (ValidationErrors.Count = 0)
    End Function

    'Confirms the currently edited record before moving to the selected record.
    Private Sub ConfirmDiscard(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            'Since user said ok to discard changes then undo the current item.
            If Me.CurrentItem.Row.RowState = DataRowState.Added Then
                Me.CurrentItem.Row.Delete()
            Else
                Me.CurrentItem.Row.RejectChanges()
                'Once the changes are rejected for the current item then refresh the current item details
                Me.CurrentReferenceTableRowWrapper = RefreshCurrentItem(Me.CurrentItem)
            End If
            'Now set the moved to item as the current item
            Dim drv As DataRowView = DirectCast(e.PassedParameter, DataRowView)
            CurrentItem = drv
            'For new record clear all the validation errors if exist before binding the new rows
            Me.ClearAllValidationErrors()
        Else
            'Reset the current record as the user said no to discard the changed record
            Dim dv As ICollectionView = CollectionViewSource.GetDefaultView(ItemList)
            dv.MoveCurrentTo(CurrentItem)
        End If
    End Sub

    Private Sub CheckForForeignTableReference(item As DataColumnWrapper)
        ' The table's own ID column ends with the same suffix but is not a foreign key.
        item.IsForeignKey = item.ColumnName.EndsWith(ReferenceTable.IDColumnName) And (Not item.ColumnName = ReferenceTable.IDColumnName)
        If item.IsForeignKey Then
            'Check if there is any special mapping that needs to be done based on the column name 
            Dim foreignTableName = (From m In ReferenceTable.ForeignTableMappings.Elements("Mapping")
                Where String.Compare(m.Attribute("SourceTable").Value, item.TableName, True) = 0 _
                    And (String.Compare(m.Attribute("ForeignKeyColumnName").Value, item.ColumnName, True) = 0) Select m.Attribute("TargetTable").Value).SingleOrDefault
            If String.IsNullOrEmpty(foreignTableName) Then
                'Set from the foreign key column name with the ID being removed
                foreignTableName = item.ColumnName.Split(New String() {ReferenceTable.IDColumnName}, StringSplitOptions.RemoveEmptyEntries)(0)
            End If
            item.ForeignTableName = foreignTableName
        End If
    End Sub
    ''' <summary>
    ''' <para>Gets the data type of the selected column from the schema table if exists else returns from the table directly</para>
    ''' </summary>
    ''' <param name="col">current table column</param>
    ''' <returns>The string value representing the column's data type</returns>
    ''' <remarks></remarks>
    Private Function GetDataType(ByVal col As DataColumn) As String
        Dim dateType = GetColumnSchemaValue(col.ColumnName, DataColumnWrapper.DATA_TYPE)
        Dim scale = GetColumnSchemaValue(col.ColumnName, DataColumnWrapper.NUMERIC_SCALE)
        ' A scale above zero means a fractional type, e.g. decimal(10,2) gives "decimal",
        ' while an int with scale 0 gives "numeric".
        If DataColumnWrapper.NumericTypes.IndexOf(dateType) > -1 Then
            If (Not String.IsNullOrEmpty(scale) AndAlso Convert.ToInt32(scale) > 0) Then
                Return "decimal"
            Else
                Return "numeric"
            End If
        ElseIf (DataColumnWrapper.DateTypes.IndexOf(dateType) > -1) Then
            Return "date"
        ElseIf dateType = "bit" Then
            Return dateType
        ElseIf (DataColumnWrapper.BinaryTypes.IndexOf(dateType) > -1) Then
            Return "binary"
        Else
            Return "string"
        End If
    End Function

    Public Sub SetCurrentColumn(value As DataColumnWrapper)
        If CurrentItem Is Nothing Then
            Return
        End If
        'Ignores the CreatedBy, LastModifiedBy, LastModifiedDate, Logmaster system tracking fields
        If ReferenceTable.ExcludedColumns.IndexOf(value.ColumnName) < 0 Then
            Try
                If Not TypeOf value.ColumnValue Is String Then
                    CurrentItem(value.ColumnName) = value.ColumnValue
                Else
                    ' Empty text is stored as DBNull, so a cleared optional field is saved as
                    ' NULL rather than as an empty string.
                    CurrentItem(value.ColumnName) = IIf(String.IsNullOrEmpty(value.ColumnValue.ToString), DBNull.Value, value.ColumnValue)
                End If
                ' Audit columns are stamped only when the table has them.
                If CurrentItem.Row.Table.Columns.Contains(DataColumnWrapper.LastModifiedByAppUserID) Then
                    CurrentItem(DataColumnWrapper.LastModifiedByAppUserID) = AppUser.LoggedInUser.ID
                End If
                If CurrentItem.Row.Table.Columns.Contains(DataColumnWrapper.LastModifiedDate) Then
                    CurrentItem(DataColumnWrapper.LastModifiedDate) = TormevoDateTime.Now
                End If

                ValidateUniqueItem()
                If Not IsLoading Then
                    ' Do not mark the page dirty when loading other screens
                    PageIsDirty = True
                End If
            Catch ex As ArgumentException
                ' DataRow raises ArgumentException when the value cannot be converted to the
                ' column type. The row keeps its previous value, the audit stamps and dirty
                ' flag below are skipped, and the message is attached to the column wrapper.
                Dim msg = String.Format("Invalid Value entered for {0}", value.ColumnName)
                If TypeOf ex.InnerException Is OverflowException Then

                    Dim t As Type = CurrentItem.Row.Table.Columns(value.ColumnName).DataType
                    msg = (String.Format("Invalid value. Please enter a value between {0} and {1}", t.GetField("MinValue").GetValue(value.ColumnValue), t.GetField("MaxValue").GetValue(value.ColumnValue)))
                End If
                value.AddValidationError("ColumnValue", msg, MessageType.Erratum)
            End Try
        End If
    End Sub

    Public Function IsReferenceTableRecordStatic([record] As DataRowView) As Boolean
        If [record] Is Nothing Then
            Return False
        End If
        Dim strTableName = [record].Row.Table.TableName 'now get the locked record info
        For Each col As DataColumn In [record].Row.Table.Columns
            Dim strColName As String = col.ColumnName
            ' DBNull columns are never matched against locked values.
            If Not [record].Item(strColName).Equals(DBNull.Value) Then 'note that null values are not considered when checking for statics
                Dim strColValue As String = [record].Item(strColName).ToString

                ' Table, column and value are compared case-insensitively, and a match on any
                ' single column locks the whole record, e.g. a Code of "abc" matches a locked
                ' ColumnValue of "ABC".
                If (From x In ReferenceTable.LockedRecords.Elements(XName.Get("LockedRecord", "")) Where (x.<TableName>.Value.ToUpper = strTableName.ToUpper) And (x.<ColumnName>.Value.ToUpper = strColName.ToUpper) And (x.<ColumnValue>.Value.ToUpper = strColValue.ToUpper)).Any Then
                    'match is found so this record is LOCKED!!!
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Private Sub UpdateDisplayOrder()
        If Not ItemList.Columns.Contains("DisplayOrder") Then
            Return
        End If

        Dim NextAvailableDisplayOrder As Integer = 0
        NextAvailableDisplayOrder = 0
        Dim UpdateDisplayOrder = False
        ' Sorts by the current DisplayOrder and renumbers from 1 with no gaps, e.g. 10, 20,
        ' 20, 40 becomes 1, 2, 3, 4, with the two 20s keeping their row order. Every row must
        ' hold a DisplayOrder, since CInt fails on DBNull.
        For Each _DataRow As DataRow In From _DataRow1 In ItemList.Rows.OfType(Of DataRow)() Order By CInt(_DataRow1("DisplayOrder"))
            NextAvailableDisplayOrder = NextAvailableDisplayOrder + 1
            _DataRow("DisplayOrder") = NextAvailableDisplayOrder
        Next
    End Sub

#End Region

End Class
