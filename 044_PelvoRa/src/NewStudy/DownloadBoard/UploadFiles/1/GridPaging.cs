// DataGrid 페이지 나누기
Grid.AllowCustomPaging = true;
