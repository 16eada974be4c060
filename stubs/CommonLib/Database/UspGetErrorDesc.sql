-- Stand-in body of the stored procedure UspGetErrorDesc: the description for @RespCode.
SELECT ErrorDesc FROM ErrorCode WHERE RespCode = @RespCode;
