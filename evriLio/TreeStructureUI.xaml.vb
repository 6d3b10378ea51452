Partial Public Class TreeStructureUI

End Class
