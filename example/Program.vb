Imports PelvaVel
Imports PelvaVel.MySqlServer

''' <summary>
''' Calls the library as the program does: settings in each store, then the database update of the
''' scripts folder given as the first argument.
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        Dim Database = Configuration.ConfigurationManager.ConnectionStrings("PelvaVel")
        MyConnection.R_CurrentConnection = New MyConnection(Database.ConnectionString, Database.ProviderName)
        MySetting.R_CurrentUserID = 1

        MySetting.FileSaveSetting("Language", "en")
        MySetting.RegSaveSetting("Theme", "dark")
        MySetting.SqlSaveSetting("Printer", "Office")
        MySetting.RegSaveSetting("MainForm", MySetting.ConvertBoundToSrting(New Rectangle(10, 20, 800, 600)))
        Console.WriteLine("File: Language = " & MySetting.FileGetSetting("Language"))
        Console.WriteLine("Registry: Theme = " & MySetting.RegGetSetting("Theme"))
        Console.WriteLine("Database: Printer = " & MySetting.SqlGetSetting("Printer"))
        Console.WriteLine("Bounds: MainForm = " & MySetting.ConvertSrtingToBound(MySetting.RegGetSetting("MainForm")).ToString())

        Console.WriteLine("Update: " & New SQLDataBaseUpdate(MyConnection.R_CurrentConnection, Args(0)).Update())
    End Sub
End Module
