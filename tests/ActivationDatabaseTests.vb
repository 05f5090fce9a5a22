' The trial registration and the update check, against the SQL Server stand-in.
Public Class ActivationDatabaseTests
    Inherits ProgramTest

    <Fact>
    Public Sub RegistrationInsertsOnceThenSetsRetrial()
        SetTrialStart(3)
        Dim page As STPAGE = StartPage()
        ' Emptying the table makes the first autoreg find no row and insert one; the second call
        ' then meets that row and only sets retrial, as the later assertions expect.
        Sql("DELETE FROM Activationeasys")
        ' CStr of a Date uses the current culture, giving the same text that the assertions
        ' compare with the registry value and the table's date columns.
        Dim today As String = CStr(Date.Today)

        page.autoreg()

        Assert.Equal(today, Registry.GetValue(Easys, "lic", Nothing))
        Assert.Equal(1, CInt(Sql("SELECT count(*) FROM Activationeasys")))
        Assert.Equal("Trail|" & today & "|" & page.sysuid.Text, Sql("SELECT activation_status || '|' || trial_date || '|' || sys_id FROM Activationeasys WHERE software_no = @p0", page.syskey.Text))
        Assert.Equal(DBNull.Value, Sql("SELECT retrial FROM Activationeasys"))

        page.autoreg()

        Assert.Equal(1, CInt(Sql("SELECT count(*) FROM Activationeasys")))
        Assert.Equal(today, Sql("SELECT retrial FROM Activationeasys"))
    End Sub

    <Theory>
    <InlineData(2, True)>
    <InlineData(1, False)>
    Public Sub UpdateQuestionOnlyForHigherNumber(ByVal number As Integer, ByVal asked As Boolean)
        Sql("DELETE FROM updateeasys")
        ' Sql takes only strings, so the number is sent as nvarchar text.
        Sql("INSERT INTO updateeasys (number) VALUES (@p0)", CStr(number))
        SetTrialStart(3)

        Dim page As STPAGE = StartPage()
        Dim question As Func(Of Form) = Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "Update Available")

        ' Waits for whichever comes first: the question appearing, or the worker ending without
        ' one. Both cases are then judged on the next line.
        Assert.True(WaitFor(Function() question() IsNot Nothing OrElse Not page.BackgroundWorker1.IsBusy))
        Assert.Equal(asked, question() IsNot Nothing)
        ' Answering No through Invoke closes the dialog on its own thread, which lets the worker
        ' finish.
        If asked Then question().Invoke(New MethodInvoker(Sub() question().DialogResult = DialogResult.No))
        Assert.True(WaitFor(Function() Not page.BackgroundWorker1.IsBusy))
    End Sub
End Class
