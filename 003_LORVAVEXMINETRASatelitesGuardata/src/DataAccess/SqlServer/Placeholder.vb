' Declares an empty public class with no members in this namespace.
Namespace DataAccess.SqlServer

    Public Class Placeholder

    End Class

End Namespace
