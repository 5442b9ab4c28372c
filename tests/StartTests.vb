''' <summary>
''' Shows the default Select Database form and checks its untouched state: the survey file name in
''' the status label, nine provinces from Western Cape to Limpopo, and the year 2021. The form
''' closes even when a check fails.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub SelectDatabaseShowsFileNameProvincesAndYear()
        Dim form = Global.ObviRel.My.MyProject.Forms.frmSelectDatabase
        form.Show()
        Try
            Assert.Contains("AnnualSurveyPRIRIFEN2021.mdb", form.lblStatus.Text)
            Assert.Equal(9, form.cboProvCD.Items.Count)
            Assert.Equal("Western Cape", form.cboProvCD.Items(0).ToString())
            Assert.Equal("Limpopo", form.cboProvCD.Items(8).ToString())
            Assert.Equal("2021", form.cboYear.Text)
        Finally
            form.Close()
        End Try
    End Sub
End Class
