''' <summary>
''' Declares an empty public class that has no fields or methods of its own.
''' </summary>
Public Class GT_KhList_tmp

End Class
