' Handles the search form's lifecycle events. Closing is allowed to proceed, Cancel hides the
' form, and Load selects default units and directions, copies them into the limit fields, fixes
' distance parsing to US number formatting, and fills the form while a loading flag is raised.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Partial Public Class frmSearchSegment
    Inherits System.Windows.Forms.Form

    Private Sub frmSearchSegment_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Clears any cancellation already set when this handler runs, so the close goes ahead.
        If e.Cancel Then e.Cancel = False
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Hiding keeps the form instance and its field values for later reuse.
        Me.Hide()
    End Sub

    Private Sub frmSearchSegment_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboUnits.SelectedIndex = 0
        m_strLimit1_Units = cboUnits.Text
        m_strLimit2_Units = cboUnits.Text
        cboDirection1.SelectedIndex = 0
        cboDirection2.SelectedIndex = 0
        m_strLimit1_Direction = cboDirection1.Text
        m_strLimit2_Direction = cboDirection2.Text

        ' With en-US formatting, the distance boxes read a period as the decimal separator
        ' whatever the machine's regional settings are.
        Dim myCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
        Dim myNumberFormatInfo As System.Globalization.NumberFormatInfo = myCulture.NumberFormat
        nbxDistance1.FormatProvider = myNumberFormatInfo
        nbxDistance2.FormatProvider = myNumberFormatInfo

        ' The flag is true only while PopulateForm runs, so code that reads it can tell it is
        ' inside the initial fill.
        m_FormLoading = True
        Call PopulateForm()
        m_FormLoading = False
    End Sub


End Class
