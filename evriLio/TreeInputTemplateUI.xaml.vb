Partial Public Class TreeInputTemplateUI



End Class
