''' <summary>Makes Records.db from Schema.sql when it is missing, then keeps cash drawers in it.</summary>
Module Program

    Sub Main()
        ' The schema script runs only when Records.db is absent, so a database left by an earlier
        ' run keeps its rows.
        If Not File.Exists("Records.db") Then
            Using connection As New SqliteConnection("Data Source=Records.db")
                connection.Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Schema.sql")))
            End Using
        End If

        Dim service As New ReceiptService()
        For Each drawer In {New CashDrawer With {.CashDrawerName = "Front Counter", .IsActive = True}, New CashDrawer With {.CashDrawerName = "Old Vault"}}
            ' Passing 0 as the id to ignore means a drawer saved on an earlier run is found and
            ' skipped instead of being saved twice.
            If Not service.IsCashDrawerNameUsed(drawer.CashDrawerName, 0) Then
                service.SaveCashDrawer(drawer)
                ' SaveCashDrawer fills CashDrawerId on the object passed in, so the new id can be
                ' printed here.
                Console.WriteLine($"Saved drawer {drawer.CashDrawerId}: {drawer.CashDrawerName}, active: {drawer.IsActive}")
            End If
        Next
        ' Default criteria list only active drawers, so Old Vault, left with IsActive False, is
        ' not printed.
        For Each drawer In service.GetCashDrawers(New CashDrawerCriteria)
            Console.WriteLine($"Active drawer {drawer.CashDrawerId}: {drawer.CashDrawerName}")
        Next
        ' The name check ignores case, so this prints True once Front Counter is saved.
        Console.WriteLine($"Is ""front counter"" used: {service.IsCashDrawerNameUsed("front counter", 0)}")
    End Sub

End Module
