' The application's encryption helper. The library only creates it; it calls none of its members.
Public Class Encrypt
End Class
