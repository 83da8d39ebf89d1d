Imports System.Reflection
Imports Alberix.IAP.LicensingObjects
Imports Xunit

''' <summary>
''' The refusals that IAPService computes from the service's tables, fed tables of the tests' own;
''' the rules run in the order that VerifyOnlineLicense runs them.
''' </summary>
Public Class LicenseRulesTests

    ''' <summary>
    ''' The date the rules compare against; the tests' expiry dates fall before it, and 2026-05-31
    ''' is one day earlier.
    ''' </summary>
    Private Shared ReadOnly ServiceDate As New Date(2026, 6, 1)

    ''' <summary>
    ''' Builds a table from name/value pairs: one string column per name and a single row of the
    ''' values, so Row("A", "1", "B", "2") gives columns A and B with one row; no pairs give a table
    ''' with no columns and no rows.
    ''' </summary>
    Private Shared Function Row(ParamArray pairs() As String) As DataTable
        Dim table As New DataTable
        For i As Integer = 0 To pairs.Length - 1 Step 2
            table.Columns.Add(pairs(i))
        Next
        If pairs.Length > 0 Then table.Rows.Add(Enumerable.Range(0, pairs.Length \ 2).Select(Function(i) pairs(2 * i + 1)).ToArray())
        Return table
    End Function

    Private Shared ReadOnly ActiveMachine As DataTable = Row("ACTIVE", "true", "UPDATABLE", "true")

    Private Shared Function Verify(license As DataTable, Optional licenseMachine As DataTable = Nothing,
                                   Optional machine As DataTable = Nothing) As LicenseStatus
        Dim s As New LicenseStatus
        ' Each private shared rule of IAPService is called by reflection with the same status and
        ' its own table, so a later rule can overwrite what an earlier one set.
        Dim rules() As String = {"vConfigurations", "vLicense", "vLicenseMachine", "vMachine"}
        ' The configuration row gives the service date and one machine of at most two; the two
        ' machine tables default to an active, updatable row.
        Dim tables() As DataTable = {Row("SERVICEDATE", ServiceDate.ToString("s"), "MACHINECOUNT", "1", "MAXMACHINES", "2"),
                                     license, If(licenseMachine, ActiveMachine), If(machine, ActiveMachine)}
        For i As Integer = 0 To rules.Length - 1
            GetType(Global.Alberix.IAP.IAPService).GetMethod(rules(i), BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {s, tables(i)})
        Next
        Return s
    End Function

    <Fact>
    Public Sub AnExpiredLicenceIsExpiredAndItsUpdatesToo()
        ' Expires 2026-01-01 and updatable until 2026-05-31, both before 2026-06-01, so both the
        ' licence and its updates are expired.
        Dim s As LicenseStatus = Verify(Row("ACTIVE", "true", "EXPIRES_ON", "2026-01-01", "DEMO", "false",
                                            "UPDATABLE", "true", "UPDATABLE_UNTIL", "2026-05-31"))

        Assert.Equal(eLicenseStatus.Expired, s.Status)
        Assert.Equal(eUpdateStatus.Expired, s.Updates)
        Assert.Equal(ServiceDate, s.ServiceDate)
        Assert.False(s.CanExecute)
    End Sub

    <Fact>
    Public Sub ADemoPastItsEndIsDemoExpired()
        Dim s As LicenseStatus = Verify(Row("ACTIVE", "true", "DEMO", "true", "DEMO_END_ON", "2026-05-31", "UPDATABLE", "true"))

        Assert.Equal(eLicenseStatus.Demo_Expired, s.Status)
        Assert.False(s.CanExecute)
    End Sub

    <Fact>
    Public Sub AnInactiveLicenceIsBlockedAndAMissingOneUnregistered()
        Assert.Equal(eLicenseStatus.Blocked_License, Verify(Row("ACTIVE", "false", "UPDATABLE", "true")).Status)
        ' An empty table has no row, which the licence rule treats as no licence at all.
        Assert.Equal(eLicenseStatus.Unregistered, Verify(New DataTable).Status)
    End Sub

    <Fact>
    Public Sub AMachineThatIsMissingOrInactiveIsBlocked()
        Dim licence As DataTable = Row("ACTIVE", "true", "UPDATABLE", "true")

        Assert.Equal(eLicenseStatus.Blocked_License_Use_To_This_Machine, Verify(licence, licenseMachine:=Row("ACTIVE", "false", "UPDATABLE", "true")).Status)
        Assert.Equal(eLicenseStatus.Blocked_License_Use_To_This_Machine, Verify(licence, licenseMachine:=New DataTable).Status)
        Assert.Equal(eLicenseStatus.Blocked_Machine, Verify(licence, machine:=New DataTable).Status)
        ' Both machine rows are inactive: the machine rule runs after the licence-machine one, so
        ' Blocked_Machine is what remains, and the licence machine's UPDATABLE of false turns
        ' updates Inactive.
        Dim s As LicenseStatus = Verify(licence, licenseMachine:=Row("ACTIVE", "false", "UPDATABLE", "false"), machine:=Row("ACTIVE", "false", "UPDATABLE", "true"))
        Assert.Equal(eLicenseStatus.Blocked_Machine, s.Status)
        Assert.Equal(eUpdateStatus.Inactive, s.Updates)
    End Sub

End Class
