' Factory contract for new user items; UserItems uses it to build users from data rows.
Imports ObleZa.Common20.Data

Namespace UserControl
Public Interface IKsUserFactory
    Function NewUserItem() As IKsUserItem
End Interface
End Namespace
