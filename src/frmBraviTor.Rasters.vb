' Manages the raster output side of the form: which duration products are ticked in the two
' product grids, when OK may be pressed, progress display, and the export, opening, saving and
' clean-up of rasters. IsOK counts the ticked products into _NumProducts, and SaveProducts later
' uses that count as the progress-bar denominator, so IsOK has to run before an export.
' SaveProducts walks the DD products and then the MCDD products, asks IsSelected for each, and
' sends every selected pair to SaveRasterOutput. GetWorkSpace picks an ESRI workspace factory from
' the path suffix, and GetRaster, SaveRaster and DeleteTempRasters all build on it. KeepRaster
' stops DeleteTempRasters from removing any scratch raster that one of the form's raster fields
' still holds.
Option Explicit On

Imports System.Data.SqlServerCe

Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesGDB

Partial Public Class frmBraviTor
  Inherits System.Windows.Forms.Form

#Region "Configure DataProducts (Rasters)"

  ''' <summary>
  ''' Turning a row off makes its tick cell read-only, greys the text and clears the tick, so a
  ''' disabled product can never count as selected. RefreshEdit always runs on dgvDDProducts, so a
  ''' cell that is being edited there shows the new value at once. Any error is ignored.
  ''' </summary>
  Private Sub EnableDVGRow(ByRef R As DataGridViewRow, ByVal Enable As Boolean)
    Try
      If Enable Then
        R.Cells(0).ReadOnly = False
        R.DefaultCellStyle.ForeColor = Color.Black
      Else
        R.Cells(0).ReadOnly = True
        R.DefaultCellStyle.ForeColor = Color.Gray
        R.Cells(0).Value = False
      End If

      dgvDDProducts.RefreshEdit()


    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' The DurationProduct value is used directly as the row index, so the row order in both grids
  ''' must follow the enum order. Other always gives False. Any category other than DD reads the
  ''' MCDD grid. An out-of-range row or a failed conversion also returns False.
  ''' </summary>
  Private Function IsSelected(ByVal Cat As DurationCatagory, ByVal Prod As DurationProduct) As Boolean
    Try
      Dim O As Boolean = False
      If Prod <> DurationProduct.Other Then
        If Cat = DurationCatagory.DD And Prod <> DurationProduct.Other Then
          O = dgvDDProducts.Rows(Prod).Cells(0).Value
        Else
          O = dgvCMDDProducts.Rows(Prod).Cells(0).Value

        End If
      End If

      Return O

    Catch ex As Exception
      Return False

    End Try
  End Function

  ''' <summary>
  ''' Rebuilds _NumProducts from scratch on every call: it counts ticked rows in both grids and adds
  ''' one when per-time-step output is wanted. Any error leaves btnOK in whatever state it already
  ''' had.
  ''' </summary>
  Private Sub IsOK()
    Try
      _NumProducts = 0

      Dim i As Int32 = 0
      For i = 0 To dgvCMDDProducts.Rows.Count - 1
        ' The cell value is an Object that is converted to Boolean, and an unset cell (Nothing)
        ' counts as unticked.
        If dgvCMDDProducts.Rows(i).Cells(0).Value Then _NumProducts += 1
      Next

      For i = 0 To dgvDDProducts.Rows.Count - 1
        If dgvDDProducts.Rows(i).Cells(0).Value Then _NumProducts += 1
      Next

      If chkModelOutputForEachTimeStep.Checked Then _NumProducts += 1
      ' OK starts out enabled only if at least one model is checked, a data view exists, an output
      ' folder is given, at least one product is chosen and a database is selected. The checks
      ' that follow can only turn it off again.
      btnOK.Enabled = cbxModels.CheckedItems.Count > 0 And Not _DBDV Is Nothing And tbxDir.Text <> "" And _NumProducts > 0 And cboDatabases.SelectedIndex > -1

      If Not _SQLCeConnection Is Nothing Then
        If _SQLCeConnection.State <> ConnectionState.Open Then btnOK.Enabled = False
      End If

      If Not _DBDV Is Nothing Then
        ' ToTable builds a table from the rows the view currently shows, so a filter that matches
        ' no rows also disables OK.
        If _DBDV.ToTable.Rows.Count <= 0 Then btnOK.Enabled = False
      End If
    Catch ex As Exception

    End Try
  End Sub



  ''' <summary>
  ''' Shows SubTotal as a percentage of Total. Assigning to the Int16 rounds the value: 1 of 3 gives
  ''' 33, 2 of 3 gives 67 and 3 of 4 gives 75. A SubTotal larger than Total is clamped to 100, and a
  ''' zero or negative input shows 0. DoEvents lets the form repaint during long loops that run on
  ''' the UI thread.
  ''' </summary>
  Private Sub PBValue(ByRef PB As ProgressBar, ByVal SubTotal As Int32, ByVal Total As Int32, Optional ByVal SetMsg As Boolean = False, Optional Msg As String = "")
    Try
      Dim TmpValue As Int16 = 0
      If Total <= 0 Or SubTotal <= 0 Then
        PB.Value = 0
      Else
        TmpValue = SubTotal / Total * 100
        If TmpValue > 100 Then TmpValue = 100
        PB.Value = TmpValue
      End If
      If SetMsg Then lblMsg1.Text = Msg
      Application.DoEvents()

    Catch ex As Exception

    End Try
  End Sub

#End Region

#Region "Export Rasters"

#Region "Time Step"
  ''' <summary>
  ''' The day option always means a step of 1. Otherwise numDays is used, and a failed conversion
  ''' also falls back to 1.
  ''' </summary>
  Private Sub SetTimeStep()
    Try
      If radDay.Checked Then
        _TimeStep = 1
      Else
        _TimeStep = Convert.ToInt32(numDays.Value)
      End If
    Catch ex As Exception
      _TimeStep = 1
    End Try
  End Sub

  Private Function GetFilterOperator(ByVal Index As Int32) As String
    Try
      Dim F As String = ""
      Select Case Index
        Case 0
        Case 1
        Case 2
        Case 3
        Case Else
          F = ""
      End Select
      Return F

    Catch ex As Exception
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Sends the TimeStep category with product Other to SaveRasterOutput. The same error line is
  ''' logged whether it returns False or throws.
  ''' </summary>
  Private Sub ExportTimeStep()
    Try
      AddLogText("Exporting time step...", LogLabel.LabelNone, False, True, False, False)
      Dim Success As Boolean = SaveRasterOutput(DurationCatagory.TimeStep, DurationProduct.Other)
      If Success Then
        AddLogText("...successfully exported time step", LogLabel.LabelNone, False, False, False, False)
      Else
        AddLogText("Could not export time step", LogLabel.LabelError, False, False, False, True)
      End If

    Catch ex As Exception
      AddLogText("Could not export time step", LogLabel.LabelError, False, False, False, True)
    End Try
  End Sub

#End Region
#Region "Model Parameters"

  ''' <summary>
  ''' Works the same way as ExportTimeStep, but for the Parameters category.
  ''' </summary>
  Private Sub ExportModelParameters()
    Try
      AddLogText("Exporting model parameters...", LogLabel.LabelNone, False, True, False, False)
      Dim Success As Boolean = SaveRasterOutput(DurationCatagory.Parameters, DurationProduct.Other)
      If Success Then
        AddLogText("...successfully exported model parameters", LogLabel.LabelNone, False, False, False, False)
      Else
        AddLogText("Could not export parameters", LogLabel.LabelError, False, False, False, True)
      End If

    Catch ex As Exception
      AddLogText("Could not export parameters", LogLabel.LabelError, False, False, False, True)
    End Try
  End Sub


#End Region
#Region "Daily Raster Data"

#End Region
#Region "Multi-Day Constant Raster Data"

#End Region
#Region "Multi-Day Variable Rasters"

#End Region

  ''' <summary>
  ''' Products are saved in a fixed order: seven DD products, then the same seven plus Events for
  ''' MCDD. Each save result is ANDed into Saved with the call written first, so every selected
  ''' product is still tried after a failure, and Saved ends False if any save failed. The bar
  ''' reaches i out of _NumProducts. For example, with three grid products plus per-time-step
  ''' output, _NumProducts is 4 and the bar ends at 75.
  ''' </summary>
  Private Sub SaveProducts()
    Try
      lblMsg1.Text = "Saving output products..."
      AddLogText("Saving output products...", LogLabel.LabelNone, False, True, False, False)
      Dim i As Int32 = 0
      Dim Saved As Boolean = True
      If IsSelected(DurationCatagory.DD, DurationProduct.DurationDays) Then
        Saved = SaveRasterOutput(DurationCatagory.DD, DurationProduct.DurationDays) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")
      End If

      If IsSelected(DurationCatagory.DD, DurationProduct.SDate) Then
        Saved = SaveRasterOutput(DurationCatagory.DD, DurationProduct.SDate) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.DD, DurationProduct.Mean) Then
        Saved = SaveRasterOutput(DurationCatagory.DD, DurationProduct.Mean) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If


      If IsSelected(DurationCatagory.DD, DurationProduct.Min) Then
        Saved = SaveRasterOutput(DurationCatagory.DD, DurationProduct.Min) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.DD, DurationProduct.Max) Then
        Saved = SaveRasterOutput(DurationCatagory.DD, DurationProduct.Max) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If


      If IsSelected(DurationCatagory.DD, DurationProduct.Sum) Then
        Saved = SaveRasterOutput(DurationCatagory.DD, DurationProduct.Sum) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.DD, DurationProduct.StDev) Then
        Saved = SaveRasterOutput(DurationCatagory.DD, DurationProduct.StDev) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.MCDD, DurationProduct.DurationDays) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.DurationDays) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.MCDD, DurationProduct.SDate) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.SDate) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.MCDD, DurationProduct.Mean) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.Mean) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If


      If IsSelected(DurationCatagory.MCDD, DurationProduct.Min) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.Min) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.MCDD, DurationProduct.Max) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.Max) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If


      If IsSelected(DurationCatagory.MCDD, DurationProduct.Sum) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.Sum) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.MCDD, DurationProduct.StDev) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.StDev) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If

      If IsSelected(DurationCatagory.MCDD, DurationProduct.Events) Then
        Saved = SaveRasterOutput(DurationCatagory.MCDD, DurationProduct.Events) And Saved
        i += 1
        PBValue(PB1, i, _NumProducts, False, "")

      End If
      ' One summary line is logged for the whole batch, so it does not say which product failed.
      If Saved Then
        AddLogText("...Saving output was successful", LogLabel.LabelNone, False, False, False, False)
      Else
        AddLogText("Saving output products", LogLabel.LabelError, False, False, False, False)
      End If

    Catch ex As Exception
      LogException(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The parts are not zero-padded: 1 day, 2 h, 3 min and 4 s gives "1:2:3:4". Days holds whole
  ''' days and Hours runs from 0 to 23. If dtStop is before dtStart, every part is negative.
  ''' </summary>
  Private Function GetElapsedTime(ByVal dtStart As DateTime, ByVal dtStop As DateTime) As String
    Try
      Dim elapsedTime As TimeSpan = dtStop - dtStart

      Return "Elapsed Time [d:h:m:s] = " & elapsedTime.Days _
                         & ":" & elapsedTime.Hours _
                         & ":" & elapsedTime.Minutes _
                         & ":" & elapsedTime.Seconds

    Catch ex As Exception
      Return ""
    End Try
  End Function


#End Region

  ''' <summary>
  ''' The workspace is tried first as IRasterWorkspace2 (a raster folder) and then as
  ''' IRasterWorkspaceEx (a geodatabase). If it is neither, or the name cannot be opened, RDS stays
  ''' Nothing or the open throws, and the function returns Nothing.
  ''' </summary>
  Private Function GetRaster(ByVal WS As IWorkspace, ByVal Name As String) As IRaster
    Try
      Dim RasterWS As IRasterWorkspace2 = Nothing
      Dim RasterWSEx As IRasterWorkspaceEx = Nothing
      Dim RDS As IRasterDataset3 = Nothing

      If TypeOf WS Is IRasterWorkspace2 Then
        RasterWS = WS
        RDS = RasterWS.OpenRasterDataset(Name)
      ElseIf TypeOf WS Is IRasterWorkspaceEx Then
        RasterWSEx = WS
        RDS = RasterWSEx.OpenRasterDataset(Name)
      End If

      Return RDS.CreateDefaultRaster()

    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' The factory is picked by a case-insensitive path suffix: ".gdb" means a file geodatabase,
  ''' ".mdb" an Access geodatabase, and anything else a folder of raster files. Each open has its
  ''' own Try, so a failed open or a failed cast to the raster interface returns Nothing. A Nothing
  ''' path also returns Nothing, through the outer Catch.
  ''' </summary>
  Private Function GetWorkSpace(ByVal LocationStr As String) As IWorkspace
    Try
      Dim WS As IWorkspace = Nothing
      Dim WSF As IWorkspaceFactory2 = Nothing

      Dim RasterWS As IRasterWorkspace2 = Nothing
      Dim RasterWSEx As IRasterWorkspaceEx = Nothing


      If LocationStr.ToLower.EndsWith(".gdb") Then
        WSF = New FileGDBWorkspaceFactory

        Try
          RasterWSEx = WSF.OpenFromFile(LocationStr, 0)
          WS = RasterWSEx
        Catch ex1 As Exception
        End Try

      ElseIf LocationStr.ToLower.EndsWith(".mdb") Then
        WSF = New AccessWorkspaceFactory

        Try
          RasterWSEx = WSF.OpenFromFile(LocationStr, 0)
          WS = RasterWSEx

        Catch ex2 As Exception
        End Try

      Else
        WSF = New RasterWorkspaceFactory

        Try
          RasterWS = WSF.OpenFromFile(LocationStr, 0)
          WS = RasterWS
        Catch ex3 As Exception
        End Try


      End If

      Return WS

    Catch ex As Exception
      Return Nothing

    End Try
  End Function

#Region "Delete Temp Rasters"

  ''' <summary>
  ''' Clears rasters from the scratch "Rasters" folder unless KeepRaster says a field still uses
  ''' them. If the workspace cannot be opened, the Datasets call throws, nothing is deleted and no
  ''' error is logged.
  ''' </summary>
  Private Sub DeleteTempRasters(ByVal SupressMessages As Boolean)
    Try

      If Not SupressMessages Then AddLogText("Deleteing tempory rasters...", LogLabel.LabelNone, False, False, False, True)

      Dim TmpWS As IWorkspace = GetWorkSpace(_ScratchDir + "/Rasters")
      Dim RasterDatasets As IEnumDataset = TmpWS.Datasets(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTRasterDataset)
      Dim RAS As IRasterDataset = RasterDatasets.Next
      Dim ToDelete As IDataset()
      Dim DS As IDataset
      Dim Name As String
      Dim i As Int32
      'Need to get a handle on the rastdatasets to delete
      While Not RAS Is Nothing

        DS = RAS
        Name = DS.Name
        If Not KeepRaster(Name) Then

          ' The array grows by one slot for each match (size 1, then 2, and so on), and the new
          ' dataset goes into the last slot.
          If ToDelete Is Nothing Then
            ReDim Preserve ToDelete(0)
          Else
            ReDim Preserve ToDelete(ToDelete.Length)
          End If

          ToDelete(ToDelete.Length - 1) = RAS

        End If


        RAS = RasterDatasets.Next
      End While

      ' Deleting happens only after the enumeration has finished, and a dataset is removed only
      ' when it reports CanDelete.
      If Not ToDelete Is Nothing Then
        If ToDelete.Length > 0 Then
          For i = 0 To ToDelete.Length - 1
            DS = ToDelete(i)

            If DS.CanDelete Then DS.Delete()

          Next
        End If

      End If

      If Not SupressMessages Then AddLogText("...successfully deleted tempory rasters", LogLabel.LabelNone, False, False, False, True)

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' A raster is kept only when its trimmed, lowercased dataset name matches a raster still held in
  ''' one of the fields below and its workspace path equals the scratch "rasters" folder with a
  ''' trailing slash. Any exception returns True, so a failure keeps the raster rather than
  ''' deleting it.
  ''' </summary>
  Private Function KeepRaster(ByVal Name As String) As Boolean
    Try
      ' These are the form's working and result rasters. Any that are still Nothing are skipped in
      ' the loop.
      Dim Rasters As IRaster() = {_ModelValue, _DDStartDate, _DDStartDatePrev, _DDCount, _DDCountPrev, _DD, _DDSum, _DDSumPrev, _DDMean, _DDMin, _DDMinPrev, _DDMax, _DDMaxPrev, _DDSquareDiff, _DDSumSquareDiff, _DDSumSquareDiffPrev, _DDStdDev,
                                  _MCDDTmpCount, _MCDDTmpCountPrev, _MCDDCount, _MCDDCountPrev, _MCDD, _MCDDTmpStartDate, _MCDDTmpStartDatePrev, _MCDDStartDatePrev, _MCDDStartDate, _MCDDEventCount, _MCDDEventCountPrev, _MCDDTmpSum, _MCDDTmpSumPrev, _MCDDSum, _MCDDSumPrev, _MCDDMean, _MCDDTmpMin, _MCDDTmpMinPrev, _MCDDMin, _MCDDMinPrev,
                                  _MCDDTmpMax, _MCDDTmpMaxPrev, _MCDDMax, _MCDDMaxPrev, _MCDDSquareDiff, _MCDDTmpSumSquareDiff, _MCDDTmpSumSquareDiffPrev, _MCDDSumSquareDiff, _MCDDSumSquareDiffPrev, _MCDDStdDev}
      Dim R As IRaster = Nothing
      Dim ndx As Int32 = 0
      Dim Found As Boolean = False

      Name = Name.Trim.ToLower
      For ndx = 0 To Rasters.Length - 1
        R = Rasters(ndx)
        If Not R Is Nothing Then
          ' The first band is cast to IRasterDataset and then IDataset to get the stored name and
          ' workspace of the dataset behind the raster.
          Dim rdc As IRasterBandCollection
          rdc = R
          Dim rb As IRasterBand
          rb = rdc.Item(0)
          Dim rds As IRasterDataset
          rds = rb
          Dim ds As IDataset
          ds = rds
          Dim DSName As String = ds.Name.Trim.ToLower
          ' Both sides are lowercased, but path separators are compared exactly as written, so the
          ' scratch path must use "/" in the same way the workspace reports it.
          Dim WSDir As String = ds.Workspace.PathName.ToLower
          Dim TmpDir As String = _ScratchDir.ToLower + "/rasters/"
          If Name = DSName And WSDir = TmpDir Then
            'Found it. Mark it as keep
            Found = True
            Exit For
          End If
        End If
      Next

      Return Found

    Catch ex As Exception
      Return True
    End Try
  End Function

#End Region

#Region "Raster Layers"

  ''' <summary>
  ''' Wraps the raster in a new layer with the given name and adds it to _Map. A Nothing raster is
  ''' ignored, and errors are dropped without adding a layer.
  ''' </summary>
  Private Sub AddRasterLayer(ByVal R As IRaster, ByVal Name As String)
    Try
      If R Is Nothing Then Exit Sub

      Dim RL As IRasterLayer = New RasterLayer
      RL.CreateFromRaster(R)
      RL.Name = Name
      _Map.AddLayer(RL)

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Writes the raster as an IMAGINE file, so Name "ddmean" becomes "ddmean.img" in WSDir. It then
  ''' returns a raster read from the saved dataset, not the input raster.
  ''' </summary>
  Private Function SaveRaster(ByVal R As IRaster, ByVal WSDir As String, ByVal Name As String) As IRaster
    Try
      If R Is Nothing Then Return Nothing
      Dim Raster As IRaster = Nothing

      Dim saveas As ISaveAs = R
      Dim RasterDataset As IRasterDataset
      Dim ws As IWorkspace = GetWorkSpace(WSDir)
      RasterDataset = saveas.SaveAs(Name & ".img", ws, "IMAGINE Image")
      Raster = RasterDataset.CreateDefaultRaster
      ' The COM dataset reference is released once its default raster exists, and the returned
      ' raster stays usable for the caller.
      Marshal.ReleaseComObject(RasterDataset)
      Return Raster

    Catch ex As Exception
      Return Nothing
    End Try
  End Function


#End Region
End Class
