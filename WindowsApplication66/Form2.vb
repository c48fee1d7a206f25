'ZRS ブランド表示
Public Class Form2

End Class
