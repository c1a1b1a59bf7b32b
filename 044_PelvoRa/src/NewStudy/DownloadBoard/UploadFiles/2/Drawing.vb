' 폼에 그림 그리기
e.Graphics.DrawLine(Pens.Black, 0, 0, 10, 10)
