' Holds the controls and working state of a Windows Forms dialog. Its combo boxes select a primary
' road, a route and units, and for each of two limits a cross street and a direction. Number boxes
' show measures, offsets and a length in miles and in feet. Three ArcGIS feature layer references,
' a set of attribute column names with matching column indexes, and cached strings and doubles
' keep the values of each limit between events. Dispose releases the designer component container
' before the base form cleans up.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Measure, offset and length boxes come in a miles set and a feet set with matching names.
    ''' Code that changes one unit's box needs to keep the other set in mind.
    ''' </summary>
    Friend WithEvents nbxMeasureLengthMiles As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxOffsetMeasure2Miles As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxPairMeasure2Miles As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxOffsetMeasure1Miles As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxPairMeasure1Miles As SearchRoadSegment1.NumberBox
    Friend WithEvents chkRotate As System.Windows.Forms.CheckBox
    Friend WithEvents nbxMeasureLengthFeet As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxOffsetMeasure2Feet As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxPairMeasure2Feet As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxOffsetMeasure1Feet As SearchRoadSegment1.NumberBox
    Friend WithEvents nbxPairMeasure1Feet As SearchRoadSegment1.NumberBox
    Friend WithEvents lblMeasLength As System.Windows.Forms.Label
    Friend WithEvents lblOffset2Measure As System.Windows.Forms.Label
    Friend WithEvents lblPairNames2Measure As System.Windows.Forms.Label
    Friend WithEvents lblOffset1Measure As System.Windows.Forms.Label
    Friend WithEvents lblPairNames1Measure As System.Windows.Forms.Label
    Friend WithEvents lblDistanceUnits As System.Windows.Forms.Label
    Friend WithEvents lblRouteName As System.Windows.Forms.Label
    Friend WithEvents lblPrimaryStreet As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    ''' <summary>
    ''' The limit 2 group mirrors the limit 1 group below control for control: a cross street and
    ''' direction combo, a distance box, and labels for the maximum offset. The only difference is a
    ''' suffix of 2 instead of 1.
    ''' </summary>
    Friend WithEvents gbxLimit2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblMax2 As System.Windows.Forms.Label
    Friend WithEvents lblMaxOffset2 As System.Windows.Forms.Label
    Friend WithEvents nbxDistance2 As SearchRoadSegment1.NumberBox
    Friend WithEvents lblDirection2 As System.Windows.Forms.Label
    Friend WithEvents lblDistance2 As System.Windows.Forms.Label
    Friend WithEvents lblCrossStreet2 As System.Windows.Forms.Label
    Friend WithEvents cboDirection2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboCrossStreet2 As System.Windows.Forms.ComboBox
    Friend WithEvents gbxLimit1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblMax1 As System.Windows.Forms.Label
    Friend WithEvents lblMaxOffset1 As System.Windows.Forms.Label
    Friend WithEvents nbxDistance1 As SearchRoadSegment1.NumberBox
    Friend WithEvents lblDirection1 As System.Windows.Forms.Label
    Friend WithEvents lblDistance1 As System.Windows.Forms.Label
    Friend WithEvents lblCrossStreet1 As System.Windows.Forms.Label
    Friend WithEvents cboDirection1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboCrossStreet1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboUnits As System.Windows.Forms.ComboBox
    Friend WithEvents cboRoutes As System.Windows.Forms.ComboBox
    Friend WithEvents cboPrimaryRoads As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSubmit As System.Windows.Forms.Button

    ''' <summary>
    ''' The three layers start as Nothing, so any member call through them before assignment raises
    ''' a null reference error.
    ''' </summary>
    Private m_FLRoutes As IFeatureLayer2 = Nothing
    Private m_FLPairLimit1 As IFeatureLayer2 = Nothing
    Private m_FLPairLimit2 As IFeatureLayer2 = Nothing

    ''' <summary>
    ''' fldRID and fldRoute both hold ROUTE_NAME, so their indexes iRID and iRoute resolve to the
    ''' same column when looked up in the same table.
    ''' </summary>
    Private fldRID As String = "ROUTE_NAME"

    Private fldRoute As String = "ROUTE_NAME"
    Private fldFrom_Measure As String = "FROM_MEASURE"
    Private fldTo_Measure As String = "TO_MEASURE"
    Private fldLine_Link As String = "LINE_LINK"
    Private fldCross_Street As String = "CROSS_STREET"
    Private fldPair_Clarify As String = "PAIR_CLARIFY"
    Private fldPair_Spread As String = "PAIR_SPREAD"
    Private fldMeasure As String = "MEASURE"
    Private fldLoc_Angle As String = "LOC_ANGLE"
    Private fldFull_Name As String = "FULL_NAME"
    Private fldArea_Plan_Abbreviation As String = "AREA_PLAN_ABBREVIATION"
    Private fldPair_Names As String = "PAIR_NAMES"
    Private fldX_Y_Link As String = "X_Y_LINK"
    Private fldX_Y_Pair_Names As String = "X_Y_PAIR_NAMES"
    Private fldX_Y_Route_Name As String = "X_Y_ROUTE_NAME"

    ''' <summary>
    ''' Every index starts at -1, so an index not yet resolved cannot be mistaken for a real column
    ''' position, which starts at 0. iPrimaryRoad and iPairRID have no matching name field in this
    ''' list.
    ''' </summary>
    Private iPrimaryRoad As Integer = -1
    Private iRID As Integer = -1
    Private iPairRID As Integer = -1
    Private iRoute As Integer = -1
    Private iFromM As Integer = -1
    Private iToM As Integer = -1
    Private iLine_Link As Integer = -1
    Private iCross_Street As Integer = -1
    Private iPair_Clarify As Integer = -1
    Private iPair_Spread As Integer = -1
    Private iMeasure As Integer = -1
    Private iLoc_Angle As Integer = -1
    Private iFull_Name As Integer = -1
    Private iArea_Plan_Abbreviation As Integer = -1
    Private iPair_Names As Integer = -1
    Private iX_Y_Link As Integer = -1
    Private iX_Y_Pair_Names As Integer = -1
    Private iX_Y_Route_Name As Integer = -1

    ''' <summary>
    ''' Both flags begin False and let event handlers tell whether the form is still being filled or
    ''' has finished loading.
    ''' </summary>
    Private m_FormLoading As Boolean = False
    Private m_FormLoaded As Boolean = False

    ''' <summary>
    ''' Limit 1 and limit 2 keep parallel sets of values. User entries are held as strings starting
    ''' empty, and the pair spread is a Double starting at 0.0.
    ''' </summary>
    Private m_strPrimary As String = ""
    Private m_strRoute As String = ""
    Private m_strLimit1_Street_Name As String = ""
    Private m_strLimit1_Pair_Clarify As String = ""
    Private m_dLimit1_Pair_Spread As Double = 0.0
    Private m_strLimit1_Pair_Measure As String = ""
    Private m_strLimit1_Distance As String = ""
    Private m_strLimit1_Units As String = ""
    Private m_strLimit1_Direction As String = ""
    Private m_strLimit1_Measure As String = ""

    Private m_strLimit2_Street_Name As String = ""
    Private m_strLimit2_Pair_Clarify As String = ""
    Private m_dLimit2_Pair_Spread As Double = 0.0
    Private m_strLimit2_Pair_Measure As String = ""
    Private m_strLimit2_Distance As String = ""
    Private m_strLimit2_Units As String = ""
    Private m_strLimit2_Direction As String = ""
    Private m_strLimit2_Measure As String = ""

    ''' <summary>
    ''' These fields have no initializer, so the Doubles start at 0 and the strings at Nothing. This
    ''' differs from the limit fields above, which start as empty strings, so string tests must
    ''' allow for Nothing here.
    ''' </summary>
    Private m_dFromM As Double
    Private m_dToM As Double
    Private m_strLine_Link As String
    Private m_strFull_Name As String
    Private m_strArea_Plan_Abbreviation As String

    Private m_dFromX As Double
    Private m_dFromY As Double
    Private m_dToX As Double
    Private m_dToY As Double
    Private m_dRouteLen As Double
    Private m_dDeltaX As Double
    Private m_dDeltaY As Double

    ''' <summary>
    ''' The measure range and a maximum offset for each limit are kept as form state next to four
    ''' strings for the increasing and decreasing measure cases.
    ''' </summary>
    Private m_dMinMeasure As Double
    Private m_dMaxMeasure As Double
    Private m_dMaxOffset1 As Double
    Private m_dMaxOffset2 As Double
    Private m_strIncreaseMeasure As String
    Private m_strDecreaseMeasure As String
    Private m_strIncrease2Measure As String
    Private m_strDecrease2Measure As String

    Private m_dEndsLen As Double
    Private m_dSinuosity As Double
    Private m_dMeasureLen As Double

    Private m_bSortOrder As Boolean

    ''' <summary>
    ''' The second block of per-limit fields repeats the same layout for each limit: location angle,
    ''' offset, multiplier and pair and cross-reference names.
    ''' </summary>
    Private m_dLimit1_Loc_Angle As Double
    Private m_dLimit1_Offset As Double
    Private m_dLimit1_Multiplier As Double
    Private m_strLimit1_Pair_Names As String
    Private m_strLimit1_X_Y_Link As String
    Private m_strLimit1_X_Y_Pair_Names As String
    Private m_strLimit1_X_Y_Route_Name As String

    Private m_dLimit2_Loc_Angle As Double
    Private m_dLimit2_Offset As Double
    Private m_dLimit2_Multiplier As Double
    Private m_strLimit2_Pair_Names As String
    Private m_strLimit2_X_Y_Link As String
    Private m_strLimit2_X_Y_Pair_Names As String
    Private m_strLimit2_X_Y_Route_Name As String

    ''' <summary>
    ''' Starts False, in the same way as the load flags.
    ''' </summary>
    Private m_bCrossStreetUpdate As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the component container throws.
        Try
            ' components can be Nothing when the designer added no component that needs it. A
            ' disposing value of False means the call comes from finalization, where managed
            ' objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base form always receives the original disposing value, so it can release its
            ' own window handle and controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
