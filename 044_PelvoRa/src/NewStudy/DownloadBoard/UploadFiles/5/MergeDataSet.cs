// DataSet 합치기
ds1.Merge(ds2);
