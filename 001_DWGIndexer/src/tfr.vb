''' <summary>
''' The trial form: days left, first-use date, uses counted and the HardwareId to quote when
''' registering.
''' </summary>
Public Class tfr

    Private Sub tfr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblDaysLeft.Text = "Trial days left: " & lZileramase.ToString
        lblFirstUse.Text = "First used on: " & Cind()
        lblUses.Text = "Uses counted: " & CiteClickuri().ToString
        txtHardwareId.Text = HardwareId
    End Sub

End Class
