Partial Public Class TreeTrunksUI

End Class
