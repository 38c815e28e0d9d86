' Declares the designer-generated part of a Windows Forms dialog along with the private state it
' holds. The Dispose override releases the designer's component container and then the base form.
' The fields fall into a few groups: WithEvents control references for tabs, pickers, filters,
' grids and a log box; ArcMap application, document and map handles; an XML header document and
' node; SQL Server Compact engine, connection, command, adapter and parameter objects, with a
' DataTable and DataView; and a large set of IRaster fields, many paired with a Prev-suffixed
' partner.
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.COMSupport
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.GeoAnalyst
Imports System.IntPtr
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.SqlServerCe
Imports System.Data.DataTableReader
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data
Imports System.IO
Imports System.Xml
Imports System.Math

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is always disposed, even when disposing the
        ' component container throws.
        Try
            ' The component container is disposed only on an explicit Dispose call (disposing
            ' True) and only when it was created. A Nothing container is skipped.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This runs last so that the form's own resources are released after its designer
            ' components.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in this class attach to these controls' events through Handles
    ''' clauses. Friend makes them reachable from anywhere in the same assembly.
    ''' </summary>
    Friend WithEvents tpgModels As System.Windows.Forms.TabPage
    Friend WithEvents tpgDatabase As System.Windows.Forms.TabPage
    Friend WithEvents TC As System.Windows.Forms.TabControl
    Friend WithEvents tpgOutPut As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents cboDatabases As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Unlike a plain ListBox selection, a CheckedListBox lets several items be checked at once.
    ''' Its CheckedItems collection is empty when nothing is ticked.
    ''' </summary>
    Friend WithEvents cbxModels As System.Windows.Forms.CheckedListBox
    Friend WithEvents PB1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblMsg1 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents tbxDir As System.Windows.Forms.TextBox
    Friend WithEvents lblAvailableModels As System.Windows.Forms.Label
    Friend WithEvents lblOutputDir As System.Windows.Forms.Label
    Friend WithEvents gbxDateRange As System.Windows.Forms.GroupBox
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDateStart As System.Windows.Forms.Label
    Friend WithEvents lblDateEnd As System.Windows.Forms.Label
    Friend WithEvents gbxValueFilter As System.Windows.Forms.GroupBox
    Friend WithEvents radOR As System.Windows.Forms.RadioButton
    Friend WithEvents radAND As System.Windows.Forms.RadioButton
    Friend WithEvents gbxValueFilter2 As System.Windows.Forms.GroupBox
    Friend WithEvents tbxFilter2 As System.Windows.Forms.TextBox
    Friend WithEvents lblValueFilter2 As System.Windows.Forms.Label
    Friend WithEvents cboFilter2 As System.Windows.Forms.ComboBox
    Friend WithEvents gbxValueFilter1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbxFilter1 As System.Windows.Forms.TextBox
    Friend WithEvents lblValueFilter1 As System.Windows.Forms.Label
    Friend WithEvents cboFilter1 As System.Windows.Forms.ComboBox
    Friend WithEvents gbxTemporalResolution As System.Windows.Forms.GroupBox
    Friend WithEvents lblDays As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal limited to the control's Minimum and Maximum, so code
    ''' reading it as a day count needs a conversion.
    ''' </summary>
    Friend WithEvents numDays As System.Windows.Forms.NumericUpDown
    Friend WithEvents radMultipulDays As System.Windows.Forms.RadioButton
    Friend WithEvents radDay As System.Windows.Forms.RadioButton
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents gbxAlmanac As System.Windows.Forms.GroupBox
    Friend WithEvents btnHeader As System.Windows.Forms.Button
    Friend WithEvents tbxModelDir As System.Windows.Forms.TextBox
    Friend WithEvents lblModelDirectory As System.Windows.Forms.Label
    Friend WithEvents btnModelBrowse As System.Windows.Forms.Button
    Friend WithEvents btnViewDB As System.Windows.Forms.Button
    Friend WithEvents tpgProducts As System.Windows.Forms.TabPage
    Friend WithEvents tbxLog As System.Windows.Forms.TextBox
    Friend WithEvents lblLog As System.Windows.Forms.Label
    Friend WithEvents chkEnableFilter As System.Windows.Forms.CheckBox
    Friend WithEvents chkModelOutputForEachTimeStep As System.Windows.Forms.CheckBox
    Friend WithEvents chkModelParameters As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Each grid takes a checkbox column followed by a text column, declared below.
    ''' </summary>
    Friend WithEvents dgvDDProducts As System.Windows.Forms.DataGridView
    Friend WithEvents dgvCMDDProducts As System.Windows.Forms.DataGridView
    Friend WithEvents gbxMaximumConsecutiveDurationDays As System.Windows.Forms.GroupBox
    Friend WithEvents gbxDuration As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' DataGridViewCheckBoxColumn cells hold Boolean values, or Nothing while a row's cell is still
    ''' unset.
    ''' </summary>
    Friend WithEvents colCMDDChecked As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colCMDDProduct As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDDChecked As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colDDProduct As System.Windows.Forms.DataGridViewTextBoxColumn

#Region "Test Objects"
    ''' <summary>
    ''' These test fields are Nothing until they are assigned.
    ''' </summary>
    Private _TestPoint As ESRI.ArcGIS.Geometry.IPoint

    Private _TestDT As DataTable


    ''' <summary>
    ''' A StreamWriter buffers its output. Text reaches the file only on Flush, Close or Dispose.
    ''' </summary>
    Private _LogFile As StreamWriter
#End Region
    ''' <summary>
    ''' Microsoft.VisualBasic.Collection indexes from 1, not 0, and can also look items up by string
    ''' key.
    ''' </summary>
    Private _ParameterInfoCollection As Collection

    Private _TimeStepDT As DataTable

#Region "Raster Products"


    Private _StartDT As DateTime

    Private _App As IApplication
    Private _Doc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Private _Map As IMap

    Private _XMLHeaderFile As XmlDocument
    Private _XMLHeaderNode As XmlNode

    ''' <summary>
    ''' This array is Nothing until it is assigned, so its length can be read only after that.
    ''' </summary>
    Private _DBFN() As String       'Array of strings containing Database file names (fully qualified).
    Private _DBDT As DataTable      'Table containing specified data from all Databases.
    ''' <summary>
    ''' A DataView sorts and filters through Sort and RowFilter without changing the rows of its
    ''' table.
    ''' </summary>
    Private _DBDV As DataView

    ''' <summary>
    ''' SqlCeEngine works on a database file as a whole. Connection, command, adapter and parameters
    ''' cover ordinary queries.
    ''' </summary>
    Private _SQLCeEngine As SqlCeEngine
    Private _SQLCeCommand As SqlCeCommand
    ''' <summary>
    ''' A SqlCeConnection must be open before the command runs a query directly. A data adapter's
    ''' Fill opens and closes it by itself when it is closed.
    ''' </summary>
    Private _SQLCeConnection As SqlCeConnection

    Private _SQLCeDataAdapter As SqlCeDataAdapter
    Private _SqlCeParameterD As SqlCeParameter
    Private _SqlCeParameterV As SqlCeParameter
#End Region

#Region "RTP"
    ''' <summary>
    ''' Dim at class level declares a Private field, the same as the Private declarations above.
    ''' </summary>
    Dim _RM As IRasterModel
    Dim _RAE As IRasterAnalysisEnvironment

    Dim _ModelValue As IRaster

    ''' <summary>
    ''' Most of these DD rasters have a Prev-suffixed partner of the same type. _DD, _DDMean,
    ''' _DDSquareDiff and _DDStdDev do not.
    ''' </summary>
    Dim _DDStartDate As IRaster
    Dim _DDStartDatePrev As IRaster
    Dim _DDCount As IRaster
    Dim _DDCountPrev As IRaster
    Dim _DD As IRaster
    Dim _DDSum As IRaster
    Dim _DDSumPrev As IRaster
    Dim _DDMean As IRaster
    Dim _DDMin As IRaster
    Dim _DDMinPrev As IRaster
    Dim _DDMax As IRaster
    Dim _DDMaxPrev As IRaster
    Dim _DDSquareDiff As IRaster
    Dim _DDSumSquareDiff As IRaster
    Dim _DDSumSquareDiffPrev As IRaster
    Dim _DDStdDev As IRaster

    ''' <summary>
    ''' The MCDD fields use the same naming scheme, adding Tmp-prefixed rasters that have Prev
    ''' partners of their own.
    ''' </summary>
    Dim _MCDDTmpCount As IRaster
    Dim _MCDDTmpCountPrev As IRaster
    Dim _MCDDCount As IRaster
    Dim _MCDDCountPrev As IRaster
    Dim _MCDD As IRaster

    ' Intermediate start dates
    Dim _MCDDTmpStartDate As IRaster
    Dim _MCDDTmpStartDatePrev As IRaster
    Dim _MCDDStartDatePrev As IRaster
    Dim _MCDDStartDate As IRaster
    Dim _MCDDEventCount As IRaster
    Dim _MCDDEventCountPrev As IRaster

    ''' <summary>
    ''' Sum, min, max and sum-of-square-difference each appear here in Tmp, Tmp Prev, plain and
    ''' plain Prev forms. Mean, square difference and standard deviation each have a single field.
    ''' </summary>
    Dim _MCDDTmpSum As IRaster
    Dim _MCDDTmpSumPrev As IRaster
    Dim _MCDDSumPrev As IRaster
    Dim _MCDDSum As IRaster
    Dim _MCDDMean As IRaster
    Dim _MCDDTmpMin As IRaster
    Dim _MCDDTmpMinPrev As IRaster
    Dim _MCDDMin As IRaster
    Dim _MCDDMinPrev As IRaster
    Dim _MCDDTmpMax As IRaster
    Dim _MCDDTmpMaxPrev As IRaster
    Dim _MCDDMax As IRaster
    Dim _MCDDMaxPrev As IRaster
    Dim _MCDDSquareDiff As IRaster
    Dim _MCDDTmpSumSquareDiff As IRaster            'Second sum of square differences
    Dim _MCDDTmpSumSquareDiffPrev As IRaster        'Second sum of square differences
    Dim _MCDDSumSquareDiff As IRaster
    Dim _MCDDSumSquareDiffPrev As IRaster
    ''' <summary>
    ''' As with every raster field here, this stays Nothing until it is assigned.
    ''' </summary>
    Dim _MCDDStdDev As IRaster
#End Region
End Class
