<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Main_Tests

    ''' <summary>
    ''' Arguments for the "settings" command; the elements after the first are expected back from
    ''' SQL_Server_Settings_Load in the same order.
    ''' </summary>
    Friend Shared ReadOnly DB_Settings As String() = {"settings", "127.0.0.1", "3306", "syndromes", "syndromes_pw", "syndromes_peg", "syndromes_dem"}

    Friend Shared Function Run(ByVal Exit_Code As Integer, ParamArray Args As String()) As String
        Dim Output As New IO.StringWriter
        Dim Console_Out As IO.TextWriter = Console.Out
        ' Console.Out is process-wide, which is why parallel test runs are disabled for the
        ' assembly.
        Console.SetOut(Output)
        Try
            Assert.Equal(Exit_Code, Main(Args))
        Finally
            ' Restored in Finally so a failed exit-code assertion does not leave later output
            ' captured.
            Console.SetOut(Console_Out)
        End Try
        ' Trailing newline characters from WriteLine are dropped so single-line output compares as
        ' bare text, while inner line breaks stay.
        Return Output.ToString.TrimEnd(Environment.NewLine.ToCharArray)
    End Function

    <Fact>
    Public Sub Encrypt_Then_Decrypt_Give_The_Text_Back()
        Dim Hidden As String = Run(0, "encrypt", "root pass!", "3")
        Assert.NotEqual("root pass!", Hidden)
        Assert.Equal("root pass!", Run(0, "decrypt", Hidden, "3"))
    End Sub

    <Fact>
    Public Sub Settings_Are_Stored_Hidden_And_Load_Back()
        Run(0, DB_Settings)
        Assert.Equal(DB_Settings.Skip(1), SQL_Server_Settings_Load().Take(6))
        Assert.NotEqual("127.0.0.1", Microsoft.Win32.Registry.GetValue(Reg_Path & "\SQL Server", "Host", ""))
        Assert.NotEqual("syndromes_pw", Microsoft.Win32.Registry.GetValue(Reg_Path & "\SQL Server", "Password", ""))
    End Sub

    <Fact>
    Public Sub Missing_Or_Unknown_Command_Shows_Usage()
        Assert.StartsWith("Usage:", Run(1))
        Assert.StartsWith("Usage:", Run(1, "launch"))
    End Sub

End Class
