' A subclass of DataAccess that adds no members of its own and exposes only what it inherits.
Imports SkClasses.Common.SkLog

Public Class ConvertSQL
    Inherits DataAccess


End Class
