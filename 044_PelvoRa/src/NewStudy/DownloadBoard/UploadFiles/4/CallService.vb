' 웹 서비스 부르기
Dim s As New Service1()
