Imports System.Data.SqlClient
Imports Xunit
Imports Zallevia.Framework.AttributeManagement
Imports Zallevia.Framework.AttributeManagement.Exceptions
Imports Zallevia.Framework.DataServices

Public Class DataServicesTests

    <Fact>
    Public Sub AttributeLookupGivesTheDeclaredDefaultUntilOverridden()
        ' The attribute's declared default on DataAction is True.
        Dim declared As Attribute = AttributeManager.GetAttribute(GetType(DataAction), "CanUseDefaultTransaction")
        Assert.Equal(True, declared.AttributeValue.Value)
        Try
            ' The override lives in memory only; given the text "false", the lookup then returns
            ' the Boolean False.
            AttributeManager.OverrideInMemoryAttributeValue(declared, "false", GetType(DataAction))
            Assert.Equal(False, AttributeManager.GetAttribute(GetType(DataAction), "CanUseDefaultTransaction").AttributeValue.Value)
        Finally
            ' Finally puts True back even when the assert fails, so other tests read the declared
            ' value.
            AttributeManager.OverrideInMemoryAttributeValue(declared, True, GetType(DataAction))
        End Try
        ' An unknown attribute name throws instead of returning Nothing.
        Assert.Throws(Of AttributeNotFoundException)(Function() AttributeManager.GetAttribute(GetType(DataAction), "NoSuchSetting"))
    End Sub

    <Fact>
    Public Sub DataActionRefusesMissingCredentials()
        ' Missing credentials are refused in the constructor itself.
        Assert.Throws(Of ZalleviaDataException)(Function() New DataAction(Nothing))
    End Sub

    <Fact>
    Public Sub ConnectionStringIsBuiltFromTheCredentials()
        ' SQL login (integrated security False), with the port written after the server and a
        ' comma.
        Dim sqlLogin As New UserCredentials("127.0.0.1,14330", "Users", "Entities", False, 7, "zallevia", "secret", Nothing, False, 1, False)
        Dim action As New DataAction(sqlLogin)
        ' Parsing the string back with SqlConnectionStringBuilder checks each part without
        ' depending on key order or spelling.
        Dim built As New SqlConnectionStringBuilder(sqlLogin.ConnectionString)
        Assert.Equal("127.0.0.1,14330", built.DataSource)
        Assert.Equal("Entities", built.InitialCatalog)
        Assert.Equal("zallevia", built.UserID)
        Assert.Equal("secret", built.Password)
        Assert.False(built.IntegratedSecurity)
        Assert.True(built.MultipleActiveResultSets)
        Assert.Same(sqlLogin, action.UserCredentials)

        ' With integrated security the given login and password are left out, so UserID reads back
        ' empty.
        Dim trusted As New UserCredentials("server", "Users", "Entities", True, 7, "ignored", "ignored", Nothing, False, 1, False)
        trusted.Application = "Synchronizer"
        ' The application name is set before the DataAction is built and shows up as
        ' ApplicationName; ToString only lets the New stand as a statement.
        Call New DataAction(trusted).ToString()
        built = New SqlConnectionStringBuilder(trusted.ConnectionString)
        Assert.True(built.IntegratedSecurity)
        Assert.Equal("", built.UserID)
        Assert.Equal("Synchronizer", built.ApplicationName)
    End Sub
End Class
