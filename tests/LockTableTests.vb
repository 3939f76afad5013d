Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports Xunit

Public Class LockTableTests

    Public Sub New()
        Configure("LOCKTABLE")
    End Sub

    <Fact>
    Public Sub RetriesAreCountedAndResetPerMac()
        ' ExitsTable returns True for the table that Configure has just emptied, so every MAC
        ' starts at 0 retries.
        Assert.True(CLS_LockTable.ExitsTable())
        Assert.Equal(0, CLS_LockTable.GetLoginRetries("AA-01"))

        ' Each IncreaseLoginRetries call adds one for that MAC and returns True.
        Assert.True(CLS_LockTable.IncreaseLoginRetries("AA-01", "PC1"))
        Assert.True(CLS_LockTable.IncreaseLoginRetries("AA-01", "PC1"))
        CLS_LockTable.IncreaseLoginRetries("BB-02", "PC2")
        Assert.Equal(2, CLS_LockTable.GetLoginRetries("AA-01"))
        Assert.Equal(1, CLS_LockTable.GetLoginRetries("BB-02"))

        ' ResetLoginRetries sets only the given MAC back to 0; BB-02 keeps its count.
        Assert.True(CLS_LockTable.ResetLoginRetries("AA-01", "PC1"))
        Assert.Equal(0, CLS_LockTable.GetLoginRetries("AA-01"))
        Assert.Equal(1, CLS_LockTable.GetLoginRetries("BB-02"))
    End Sub

End Class
