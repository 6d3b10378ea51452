' Defines a request contract that pairs user authentication with a response object.
Namespace webApi
  Public Interface IDataRequest
    Property user As UserAuthentication
    Property respone As Response
  End Interface
End Namespace
