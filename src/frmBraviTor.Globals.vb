' Partial form class that holds the duration model's shared settings and enums, and writes its
' result rasters to disk. The constructor takes the ArcMap application, its document and the focus
' map. SaveRasterOutput uses a DurationCatagory and a DurationProduct to pick one raster field and
' a file name. It passes them to SaveRaster with the folder "Rasters" under _WorkingDir, so
' _WorkingDir must be set before any save.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Data.SqlServerCe
Imports System.Data.OleDb
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RASTERMATH = ESRI.ArcGIS.GeoAnalyst
Imports System.Data

Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

#Region "Testing Subroutines"
    Public _TestX As Double = 0
    Public _TestY As Double = 0
    Private _TestR2X As Integer = 0
    Private _TestR2Y As Integer = 0

    ''' <summary>
    ''' Flag kept public so callers outside the form can switch test-data output on or off.
    ''' </summary>
    Public _TestWriteTestData As Boolean = False

#End Region

#Region "Global Variables"

    Private _ScratchDir As String = ""
    Private _WorkingDir As String = ""

    ''' <summary>
    ''' Picks which group of rasters SaveRasterOutput writes: daily duration results, MCDD results,
    ''' the current time step's model value, or every parameter raster.
    ''' </summary>
    Private Enum DurationCatagory
        DD = 0
        MCDD = 1
        TimeStep = 2
        Parameters = 3
    End Enum

    ''' <summary>
    ''' Picks which statistic raster is saved within the DD or MCDD group. For DD, Events and Other
    ''' match no case, so nothing is written.
    ''' </summary>
    Private Enum DurationProduct
        DurationDays = 0
        Mean = 1
        Min = 2
        Max = 3
        Sum = 4
        StDev = 5
        SDate = 6
        Events = 7
        Other = 8
    End Enum

    Private _TimeStep As Integer = -1
    Private _FilterExp As String = ""
    Private _ModelExp As String = ""
    ''' <summary>
    ''' Used in the time-step file name, so a save at the default of -1 would write "Day_-1".
    ''' </summary>
    Private _Date As Integer = -1

    Private _NumProducts As Integer = 0

    Private _Indent As String = "    "
    Private _FirstPass As Boolean = True

    Private _LockTC As Boolean = False


#End Region

    Private Enum LogLabel
        LabelNone = 0       'Labels the line with a label specified by type
        LabelError = 1
        LabelWarning = 2
    End Enum

    Private Enum StartOrEnd
        StartDate = 0
        EndDate = 1
    End Enum

#Region "Geodatabase Globals"

#End Region

#Region "XML Header Globals"

#End Region

    'The following "stuff" is used to create, set properties, and initialize the data tables that I need.
#Region "Data Table Globals"

#End Region

#Region "Model Setup Globals"
#End Region

#Region "Output Layer Globals"


#End Region

    Public Sub New(ByVal theApplication As IApplication)
        InitializeComponent()
        ' If the cast of the document to IMxDocument fails, the exception is swallowed. _App stays
        ' set while _Doc and _Map stay unset, and the form still opens.
        Try
            _App = theApplication
            _Doc = CType(_App.Document, IMxDocument)
            _Map = _Doc.FocusMap
        Catch ex As Exception
        End Try
    End Sub

#Region "Save Raster Functions"
    ''' <summary>
    ''' Returns False only when an exception is thrown. A category and product pair with no case
    ''' still returns True, with nothing written.
    ''' </summary>
    Private Function SaveRasterOutput(ByVal Cat As DurationCatagory, ByVal Prod As DurationProduct) As Boolean
        Try
            Select Case Cat
                Case DurationCatagory.DD
                    Select Case Prod
                        Case DurationProduct.SDate
                            ' The raster returned by SaveRaster replaces the field, so later code
                            ' works on the saved copy rather than the in-memory one.
                            _DDStartDate = SaveRaster(_DDStartDate, _WorkingDir & "/Rasters", "DD_StDate")
                        Case DurationProduct.Mean
                            _DDMean = SaveRaster(_DDMean, _WorkingDir & "/Rasters", "DD_Mean")
                        Case DurationProduct.Min
                            _DDMin = SaveRaster(_DDMin, _WorkingDir & "/Rasters", "DD_Min")
                        Case DurationProduct.Max
                            _DDMax = SaveRaster(_DDMax, _WorkingDir & "/Rasters", "DD_Max")
                        Case DurationProduct.Sum
                            _DDSum = SaveRaster(_DDSum, _WorkingDir & "/Rasters", "DD_Sum")
                        Case DurationProduct.StDev
                            _DDStdDev = SaveRaster(_DDStdDev, _WorkingDir & "/Rasters", "DD_StDev")
                        Case DurationProduct.DurationDays
                            _DD = SaveRaster(_DD, _WorkingDir & "/Rasters", "DD")
                    End Select
                Case DurationCatagory.MCDD

                    '*** These are just temp rasters, so no need to save ***

                    Select Case Prod
                        Case DurationProduct.SDate
                            _MCDDStartDate = SaveRaster(_MCDDStartDate, _WorkingDir & "/Rasters", "MCDD_StDate")
                        Case DurationProduct.Mean
                            _MCDDMean = SaveRaster(_MCDDMean, _WorkingDir & "/Rasters", "MCDD_Mean")
                        Case DurationProduct.Min
                            _MCDDMin = SaveRaster(_MCDDMin, _WorkingDir & "/Rasters", "MCDD_Min")
                        Case DurationProduct.Max
                            _MCDDMax = SaveRaster(_MCDDMax, _WorkingDir & "/Rasters", "MCDD_Max")
                        Case DurationProduct.Sum
                            _MCDDSum = SaveRaster(_MCDDSum, _WorkingDir & "/Rasters", "MCDD_Sum")
                        Case DurationProduct.StDev
                            _MCDDStdDev = SaveRaster(_MCDDStdDev, _WorkingDir & "/Rasters", "MCDD_StDev")
                        Case DurationProduct.DurationDays
                            _MCDD = SaveRaster(_MCDD, _WorkingDir & "/Rasters", "MCDD")
                        Case DurationProduct.Events
                            _MCDD = SaveRaster(_MCDDEventCount, _WorkingDir & "/Rasters", "MCDD_EventCount")
                    End Select
                Case DurationCatagory.TimeStep
                    ' SaveRaster's return value is dropped here, so _ModelValue keeps its old
                    ' reference. With _Date = 12 the file name is "Day_12".
                    SaveRaster(_ModelValue, _WorkingDir & "/Rasters", "Day_" & _Date)
                Case DurationCatagory.Parameters
                    Dim row As Integer = 0
                    ' The loop starts at 1 because the collection is read by a 1-based index.
                    For row = 1 To _ParameterInfoCollection.Count() 'Loop through the param values
                        ' Each entry is an object array read at index 2 for the output name and
                        ' index 3 for the raster, so it needs at least four elements.
                        Dim tmp() As Object = _ParameterInfoCollection(row)
                        SaveRaster(tmp(3), _WorkingDir & "/Rasters", tmp(2))
                    Next
            End Select

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
