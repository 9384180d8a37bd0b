Imports System.IO

Public Class RuleTests

    <Fact>
    Public Sub IniWithoutSomeKeysReadsThemAsDefaults()
        FormHost.Run(Sub(h)
                         File.WriteAllText(Path.Combine(h.Dir, "pic_art.ini"), "[pic]" & vbLf & "path=/tmp/x" & vbLf & "[art]" & vbLf & "bgcolor=1" & vbLf)
                         Dim ht As Hashtable = Nothing
                         Assert.True(h.Form.read_ini_file(ht))
                         Assert.Equal("/tmp/x", ht("pic.path.str"))
                         Assert.Equal(1, ht("art.bgcolor.int"))
                         Assert.Equal(0, ht("thumb.size.int"))
                         Assert.Equal("", ht("pallet.cachedir.str"))
                         Assert.Equal(False, ht("art.divflag.bool"))
                         Assert.Equal(h.Form.get_ini_keys().Length, ht.Count)
                     End Sub)
    End Sub

End Class
