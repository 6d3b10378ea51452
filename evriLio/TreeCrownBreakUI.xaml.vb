Partial Public Class TreeCrownBreakUI

End Class
