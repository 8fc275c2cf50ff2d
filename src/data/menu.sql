create table menu (
    id int identity(1,1) primary key,
    [key] nvarchar(200),
    name nvarchar(100),
    parentid int,
    path nvarchar(400),
    visible nvarchar(5)
)
