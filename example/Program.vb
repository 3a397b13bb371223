' Stand-in for the Miridor application: the COM client that calls Miridor.Check.
Module Program

    Sub Main(arguments As String())
        Dim checkComponent As Object = CreateObject("Miridor.Check")
        Console.WriteLine(checkComponent.HelloWorldFromCom())
        Console.WriteLine(checkComponent.ExeVersion)
        Console.WriteLine(checkComponent.DbVersion)
        Console.WriteLine(checkComponent.Check())
        Console.WriteLine(checkComponent.CheckAsync())
        Console.WriteLine(checkComponent.Update())
        checkComponent.Help(arguments(0))
    End Sub

End Module
