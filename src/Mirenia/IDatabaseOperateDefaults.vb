' Normalizes dash-like characters in a query value: four WrapQueryReplace calls, each passing
' True, map ―, ‐, ー and ～ to the full-width minus －.
Namespace Mirenia
Module IDatabaseOperateDefaults
    Public Function WideRipToQuery(ByVal dbOperate As IDatabaseOperate, ByVal param As String) As String
        Dim strWork = dbOperate.WrapQueryReplace(param, "―", "－", True)
        strWork = dbOperate.WrapQueryReplace(strWork, "‐", "－", True)
        strWork = dbOperate.WrapQueryReplace(strWork, "ー", "－", True)
        strWork = dbOperate.WrapQueryReplace(strWork, "～", "－", True)

        Return strWork
    End Function

End Module
End Namespace
