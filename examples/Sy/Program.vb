''' <summary>
''' Prints each attempt of a retry loop that asks for another try while the attempt number is below
''' 3. It then tests four samples against three CommonReg patterns and prints HTML with its tags
''' removed.
''' </summary>
Module Program
    Sub Main()
        Dim Done = [Try].Execute(Function(n)
                                     Console.WriteLine($"attempt {n}")
                                     Return If(n < 3, TryResult.ReTry, TryResult.Success)
                                 End Function)
        Console.WriteLine($"retry result: {Done}")
        For Each Sample In {"中文", "中a", "12345", "10.0.0.256"}
            Console.WriteLine($"{Sample}: AllChinese={CommonReg.AllChinese.IsMatch(Sample)} AllNumber={CommonReg.AllNumber.IsMatch(Sample)} IP={CommonReg.IPNumber.IsMatch(Sample)}")
        Next
        Console.Write(Html.RemoveTag("<p>Hello <b>world</b><SCRIPT>alert(1)</SCRIPT> and bye</p>"))
    End Sub
End Module
