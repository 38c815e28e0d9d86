Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.GeoAnalyst
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlServerCe
Imports System.Xml

Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

#Region "Data"

#End Region

#Region "Working Subs (Standard Working)"

    ''' <summary>
    ''' Makes a new numbered workspace under C:/Temp with Rasters and DB subfolders and a new
    ''' Almanac database. The command objects are reset first, so a failure leaves them Nothing
    ''' rather than pointing at an earlier workspace.
    ''' </summary>
    Private Sub CreateScratchDir()

        'Error trap 
        Try

            _ScratchDir = ""
            _SQLCeCommand = Nothing
            _SQLCeConnection = Nothing
            _SQLCeEngine = Nothing

            If Not IO.Directory.Exists("C:/Temp") Then IO.Directory.CreateDirectory("C:/Temp")

            _ScratchDir = UniqueDir("C:/Temp", "Temp_Duration_Workspace_", True)

            ' An empty result means UniqueDir failed. In that case no subfolders or database are
            ' created.
            If _ScratchDir <> "" Then
                IO.Directory.CreateDirectory(_ScratchDir & "/Rasters")
                IO.Directory.CreateDirectory(_ScratchDir & "/DB")

                CreateSDF(_ScratchDir & "/DB", "Almanac")
            End If

        Catch ex As Exception
            AddLogText("Creating scratch workspace", LogLabel.LabelError)
            LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first BaseName plus a number, counting up from 1, that does not exist yet. For
    ''' example, if _1 and _2 exist, the result ends in _3. It returns "" when BasePath is missing
    ''' or an error occurs.
    ''' </summary>
    Private Function UniqueDir(ByVal BasePath As String, ByVal UniqueDirBaseName As String, ByVal Create As Boolean) As String

        'Error trap 
        Try

            Dim I As Long = 1

            If Not Directory.Exists(BasePath) Then
                UniqueDir = ""
                Return UniqueDir
            End If

            Do While Directory.Exists(BasePath & "/" & UniqueDirBaseName & I)
                I = I + 1
            Loop

            If Create = True Then Directory.CreateDirectory(BasePath & "/" & UniqueDirBaseName & I)

            UniqueDir = BasePath & "/" & UniqueDirBaseName & I

        Catch ex As Exception
            UniqueDir = ""

        End Try

    End Function

    ''' <summary>
    ''' Loads the table at Index and sets both pickers to its first and last dates. _DBDT and _DBDV
    ''' stay Nothing when the file is unreadable.
    ''' </summary>
    Private Sub GetDB(ByVal Index As Integer)

        'Error trap 
        Try

            'Null _DBDT
            _DBDT = Nothing
            _DBDV = Nothing

            ' _DBFN is Nothing when GetDBs found no usable database.
            If _DBFN Is Nothing Then Exit Sub

            If _DBFN(Index) <> "" Then
                Try

                    'Read the XML file into a temporary DataSet
                    Dim tempDS As New DataSet
                    tempDS.ReadXml(_DBFN(Index))

                    'Create a data table from the temporary DataSet
                    _DBDT = tempDS.Tables(cboDatabases.Items(Index))

                Catch ex As Exception
                    AddLogText("Trouble reading database: " & _DBFN(Index), LogLabel.LabelWarning)
                End Try
            End If

            'See if the table has rows
            If _DBDT.Rows.Count > 0 Then
                Try

                    'Create a data view from the table
                    _DBDV = New DataView
                    _DBDV.Table = _DBDT
                    ' Isnull turns a null into '' before the comparison, so rows whose Date or
                    ' Value is null or empty are both left out.
                    _DBDV.RowFilter = "(CONVERT(Isnull([Date],''), System.String) <> '') AND (CONVERT(Isnull([Value],''), System.String) <> '')"
                    ' With an ascending sort, row 0 holds the earliest date and the last row holds
                    ' the latest. D2 and D1 below rely on this order.
                    _DBDV.Sort = "[Date] ASC"

                    ' If no row survives the filter, the pickers keep their previous range.
                    If _DBDV.ToTable.Rows.Count = 0 Then Exit Sub

                    Dim D2 As Date = _DBDV(0)("Date")
                    Dim D1 As Date = _DBDV(_DBDV.Count - 1)("Date")

                    ' DateTimePicker rejects a MinDate above its current MaxDate. MaxDate is
                    ' raised to D2 first so the MinDate line below cannot throw when the new range
                    ' lies beyond the old one.
                    If D2 > dtpStart.MaxDate Then dtpStart.MaxDate = D2

                    dtpStart.MinDate = D2
                    dtpStart.MaxDate = D1
                    ' Value is set only after the range is set, so it always lies within MinDate
                    ' and MaxDate.
                    dtpStart.Value = D2

                    If D2 > dtpEnd.MaxDate Then dtpEnd.MaxDate = D2

                    dtpEnd.MinDate = D2
                    dtpEnd.MaxDate = D1
                    dtpEnd.Value = D1

                Catch ex As Exception
                    AddLogText("Trouble loading database: " & _DBFN(Index), LogLabel.LabelWarning)
                End Try
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds each database node whose XML file, matching XSD and Date/Value columns are all present
    ''' to cboDatabases and _DBFN.
    ''' </summary>
    Private Sub GetDBs()

        'Error trap 
        Try

            'Nullify the XML node
            Dim DBNode As XmlNode = Nothing

            'Nullify the database file name variable and set the global
            _DBFN = Nothing

            'Make sure there is a header xml node
            If _XMLHeaderNode Is Nothing Then Exit Sub

            'Make sure there are child nodes to this head node
            If _XMLHeaderNode.ChildNodes.Count = 0 Then Exit Sub

            'Retrieve the top level meta node: databases
            DBNode = GetXMLNodeByName(_XMLHeaderNode, "databases")

            'Check to see if the db node was succesfully loaded
            If DBNode Is Nothing Then
                If cbxModels.SelectedIndex > -1 Then AddLogText("Cannot find the 'databases' node within the header file: " & cbxModels.CheckedItems(0) & ".xml", LogLabel.LabelError)
                Exit Sub
            End If

            'Check to see if the db node was succesfully loaded
            If DBNode Is Nothing Then
                If cbxModels.SelectedIndex > -1 Then AddLogText("Cannot find the 'databases' node within the header file: " & cbxModels.CheckedItems(0) & ".xml", LogLabel.LabelError)
                Exit Sub
            End If

            'Nullify the child node index int
            Dim I As Integer = 0

            'Nullify a database node reference
            Dim DatabaseNode As XmlNode = Nothing

            'Loop through the database child nodes
            For I = 0 To DBNode.ChildNodes.Count - 1

                'Check to see if the child node is a database node
                If DBNode.ChildNodes(I).Name.ToLower.Trim = "database" Then

                    'Set new database node
                    DatabaseNode = DBNode.ChildNodes(I)

                    'Get the file name
                    Dim DatabasefnNode As XmlNode = DatabaseNode.Item("file_name")

                    'Get the database directory
                    Dim DatabaseDNode As XmlNode = DatabaseNode.Item("location")

                    'Check the directory info
                    If Not DatabaseDNode Is Nothing Then

                        'Create a reference to the database directory (relative to absolute path)
                        Dim DatabaseDP As String = RelativeToAbsolutePath(DatabaseDNode.InnerText, True, True)

                        'Check to see if the path to the dir node is good
                        If DatabaseDP <> "" Then

                            'Check to see that a file name exists
                            If Not DatabasefnNode Is Nothing Then

                                'Determine if there are XML files present and set the full path
                                Dim DatabasefFN As String = RelativeToAbsolutePath(DatabaseDP & "/" & DatabasefnNode.InnerText, True, False)

                                'Determine if there are XML files present and set the full path
                                If DatabasefFN <> "" Then

                                    'Create a file info from the database file name
                                    Dim DatabaseFI As New FileInfo(DatabasefFN)

                                    'Check the extension of the database file name
                                    If DatabaseFI.Extension.ToLower = ".xml" Then

                                        ' A database is listed only when an .xsd with the same
                                        ' name sits beside the .xml. Otherwise it is skipped with
                                        ' a warning.
                                        If File.Exists(Path.ChangeExtension(DatabasefFN, ".xsd")) Then

                                            'Create a temp DS and read the schema
                                            Dim tempDS As New DataSet

                                            Try

                                                tempDS.ReadXml(DatabasefFN)

                                                ' The table name is the file name with ".xml" or
                                                ' ".XML" removed. The same text is added to the
                                                ' combo below, and GetDB uses it to find the table.
                                                If HasValueAndDateFields(tempDS, DatabasefnNode.InnerText.Replace(".xml", "").Replace(".XML", "")) = True Then

                                                    'Add to the list
                                                    cboDatabases.Items.Add(DatabasefnNode.InnerText.Replace(".xml", "").Replace(".XML", ""))

                                                    'Add the 1st database path if there are no existing database files
                                                    If cboDatabases.Items.Count = 1 Then
                                                        ' _DBFN runs parallel to cboDatabases.Items, so
                                                        ' combo index i maps to the path in _DBFN(i). GetDB
                                                        ' depends on that pairing.
                                                        ReDim _DBFN(0)
                                                        _DBFN(0) = DatabasefFN
                                                    Else
                                                        'Increase the array of database file names and insert the file name
                                                        ReDim Preserve _DBFN(_DBFN.Length)
                                                        _DBFN(_DBFN.Length - 1) = DatabasefFN
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                AddLogText("Trouble reading database: " & DatabasefnNode.InnerText, LogLabel.LabelWarning)
                                            End Try
                                        Else
                                            AddLogText("Could not find XSD file for: " & DatabasefnNode.InnerText, LogLabel.LabelWarning)
                                        End If
                                    End If
                                Else
                                    AddLogText("Could not find database: " & DatabasefnNode.InnerText, LogLabel.LabelWarning)
                                End If
                            End If
                        Else
                            AddLogText("Could not find directory: " & DatabaseDNode.InnerText, LogLabel.LabelWarning, , , True)
                        End If
                    End If
                End If
            Next I

            'Alert the user to any file or directory problems.
            If cboDatabases.Items.Count = 0 Then
                ' The date, view and resolution controls are enabled only when at least one
                ' database passed every check.
                If cbxModels.SelectedIndex > -1 Then AddLogText("Either there are no database nodes in the header file or the database information is incorrect within the header file: " & cbxModels.CheckedItems(0) & ".xml", LogLabel.LabelError)
                gbxDateRange.Enabled = False
                btnViewDB.Enabled = False
                gbxTemporalResolution.Enabled = False
            Else
                cboDatabases.SelectedIndex = 0
                gbxDateRange.Enabled = True
                btnViewDB.Enabled = True
                gbxTemporalResolution.Enabled = True
            End If


        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' Column names are compared ignoring case, and both Date and Value must be present. A missing
    ''' table throws and returns False.
    ''' </summary>
    Private Function HasValueAndDateFields(ByVal DS As DataSet, ByVal TableName As String) As Boolean

        'Error trap 
        Try

            'Nullify an index int
            Dim I As Integer = 0

            Dim FoundDate As Boolean = False
            Dim FoundValue As Boolean = False

            'Create a reference to the DB table
            Dim DT As DataTable = DS.Tables(TableName)

            'Check the number of columns
            If DT.Columns.Count > 0 Then

                'Loop through the columns
                For I = 0 To DT.Columns.Count - 1

                    Dim DC As DataColumn = DT.Columns(I)

                    If DC.ColumnName.ToLower = "date" Then FoundDate = True
                    If DC.ColumnName.ToLower = "value" Then FoundValue = True

                Next
            End If


            If FoundDate And FoundValue Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Replaces the imported Almanac rows with one averaged row per day, limited to the start and
    ''' end pickers. It needs the open connection from CreateSDF and an Almanac table filled by
    ''' ImportDV. Any failing step logs and exits, and the steps before it are not undone.
    ''' </summary>
    Private Sub AvergeDailyValues()

        'Error trap 
        Try

            'Update the user what tyhis class is doing.
            lblMsg1.Text = "Calculating average daily values..."
            AddLogText("Calculating average daily values...", LogLabel.LabelNone, , True)

            'Create the command text
            Try
                ' UNIQUE([D]) holds because GROUP BY gives exactly one row per day.
                _SQLCeCommand.CommandText = "CREATE TABLE [Temp]([D] [datetime] NOT NULL, [V] [float] NOT NULL, UNIQUE ([D]))"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, , , , True)
                AddLogText("Calculating average daily values", LogLabel.LabelError)
                Exit Sub
            End Try

            'Create the command text
            Try
                ' DATEADD(day, DATEDIFF(day, 0, D), 0) drops the time of day, so every reading on
                ' one calendar day falls in one group. For example, readings at 06:00 with value 2
                ' and at 18:00 with value 4 on the same day become one row at 00:00 with value 3.
                _SQLCeCommand.CommandText = "INSERT INTO Temp(Temp.D, Temp.V) SELECT (DATEADD(day, DATEDIFF(day, 0, Almanac.D), 0)) as GroupedDate, Avg(Almanac.V) AS AverageValue FROM Almanac GROUP BY DATEADD(day, DATEDIFF(day, 0, Almanac.D), 0) ORDER BY DATEADD(day, DATEDIFF(day, 0, Almanac.D), 0)"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, , , , True)
                AddLogText("Calculating average daily values", LogLabel.LabelError)
                Exit Sub
            End Try

            'Create the command text
            Try
                ' The date range is applied after grouping, so each kept day is averaged over all
                ' of that day's readings. Only the days outside the range are removed.
                _SQLCeCommand.CommandText = "DELETE FROM Temp WHERE NOT ((D >= " & GetTSQLDate(StartOrEnd.StartDate) & ") AND (D <= " & GetTSQLDate(StartOrEnd.EndDate) & "))"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, , , , True)
                AddLogText("Applying time step", LogLabel.LabelError)
                Exit Sub
            End Try

            'Drop the Almanac table
            Try
                ' Almanac is dropped and rebuilt from Temp, so later steps read the daily averages
                ' under the same table name Almanac.
                _SQLCeCommand.CommandText = "DROP TABLE Almanac"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, , , , True)
                AddLogText("Calculating average daily values", LogLabel.LabelError)
                Exit Sub
            End Try

            Try
                _SQLCeCommand.CommandText = "CREATE TABLE [Almanac]([D] [datetime] NOT NULL, [V] [float] NOT NULL, UNIQUE ([D]))"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, , , , True)
                AddLogText("Calculating average daily values", LogLabel.LabelError)
                Exit Sub
            End Try

            Try
                _SQLCeCommand.CommandText = "INSERT INTO Almanac (Almanac.D, Almanac.V) SELECT Temp.D, Temp.V FROM Temp ORDER BY Temp.D"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, , , , True)
                AddLogText("Calculating average daily values", LogLabel.LabelError)
                Exit Sub
            End Try

            Try
                _SQLCeCommand.CommandText = "DROP TABLE Temp"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, , , , True)
                AddLogText("Calculating average daily values", LogLabel.LabelError)
                Exit Sub
            End Try

            'Update the user that complete without error
            AddLogText("...successfully calculated average daily values", LogLabel.LabelNone)

        Catch ex As Exception


        End Try


    End Sub

    Private Sub CreateSDF(ByVal Dir As String, ByVal Name As String)

        'Error trap 
        Try
            ' CreateDatabase creates a new .sdf file. The unique directory from CreateScratchDir
            ' means no earlier Almanac.sdf sits in that folder.
            _SQLCeEngine = New SqlCeEngine("Data Source='" & Dir & "/" & Name & ".sdf'")
            _SQLCeEngine.CreateDatabase()
            _SQLCeConnection = New SqlCeConnection("Data Source='" & Dir & "/" & Name & ".sdf'")
            _SQLCeCommand = New SqlCeCommand
            _SQLCeCommand.Connection = _SQLCeConnection
            ' The connection stays open so the later commands can run on it.
            _SQLCeConnection.Open()

        Catch ex As Exception
            AddLogText("Creating SQL Server Compact database", LogLabel.LabelError)
            LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the filtered, sorted rows of _DBDV into a new Almanac table. It needs GetDB to have
    ''' set _DBDV and CreateScratchDir to have opened the connection.
    ''' </summary>
    Private Sub ImportDV()

        'Error trap 
        Try

            'Update the user what tyhis class is doing.
            lblMsg1.Text = "Importing database..."
            AddLogText("Importing database...", LogLabel.LabelNone, , True)

            'Nullify the progress integer
            Dim I As Int32 = 0

            'Create a data table from the data review
            Dim DT As DataTable = _DBDV.ToTable

            'Instance the almanac class and
            'then add the Date, Value fields to the table
            CreateAlmanac()

            'Set the command text to insert rows
            _SQLCeCommand.CommandText = "INSERT INTO Almanac([D], [V]) VALUES (@D, @V)"

            'Count the rows that fail to import
            Dim LineNumber As Integer = 0

            AddLogText("Inserting rows", LogLabel.LabelNone, , , , True)

            'Loop through the rows in the DB and post them
            'to the almanac table
            For I = 0 To DT.Rows.Count - 1

                'Create local references to the current data row
                Dim CurrentRow As DataRow = DT.Rows(I)

                'Populate the parameters
                Dim D As Date = CurrentRow("Date")
                ' A Date or Value that cannot be converted throws outside the inner Try. That ends
                ' the whole import through the outer handler. The XML text of Value is read with a
                ' decimal point whatever the culture.
                Dim V As Double = Convert.ToDouble(CurrentRow("Value"), System.Globalization.CultureInfo.InvariantCulture)

                'Set the parameter values
                _SqlCeParameterD.Value = D
                _SqlCeParameterV.Value = V

                'Execute the insert
                Try
                    ' Almanac has UNIQUE([D]), so a repeated timestamp fails this insert. The
                    ' failure is counted and logged, and the loop continues.
                    _SQLCeCommand.ExecuteNonQuery()
                Catch ex As Exception
                    ' I + 1 gives the 1-based row number within the filtered, date-sorted table.
                    AddLogText("Importing line: " & I + 1, LogLabel.LabelWarning, , , , True)
                    LineNumber = LineNumber + 1
                End Try

                'Update the user's progress
                PBValue(PB1, I + 1, DT.Rows.Count)
            Next I

            'Update the user
            lblMsg1.Text = ""

            'Update the user that the import process is complete
            If LineNumber = 0 Then
                AddLogText("...database successfuly imported", LogLabel.LabelNone)
            Else
                AddLogText("Database imported (" & LineNumber & "errors)", LogLabel.LabelNone)
            End If

        Catch ex As Exception
            AddLogText("Importing database into SQL Server Compact", LogLabel.LabelError)
        End Try

    End Sub

    Private Sub CreateAlmanac()

        Try
            ' If the table cannot be created, this only logs the error. Each insert that follows
            ' then fails and is counted as an error.
            _SQLCeCommand.CommandText = "CREATE TABLE [Almanac]([D] [datetime] NOT NULL, [V] [float] NOT NULL, UNIQUE ([D]))"
            AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, , , , True)
            _SQLCeCommand.ExecuteNonQuery()
        Catch ex As Exception
            AddLogText("Executing command text", LogLabel.LabelError, , , , True)
        End Try

    End Sub

#End Region

End Class
