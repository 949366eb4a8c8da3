''' <summary>
''' Orders three outcomes ascending, so small (0) &lt; equal (1) &lt; big (2).
''' </summary>
Public Enum CompareResult
    small = 0
    equal = 1
    big = 2
End Enum
