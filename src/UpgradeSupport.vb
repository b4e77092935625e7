''' <summary>
''' Holds one DAO database engine, created once and shared program-wide.
''' </summary>
Module UpgradeSupport
    Public DAODBEngine_definst As New DAO.DBEngine
End Module
