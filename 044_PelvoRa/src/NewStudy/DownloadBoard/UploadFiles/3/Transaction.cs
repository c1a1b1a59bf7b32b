// ADO.NET 트랜잭션
SqlTransaction tx = cn.BeginTransaction();
