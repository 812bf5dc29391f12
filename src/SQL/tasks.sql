-- The "tasks" database that frmTaskAddReply lists and attaches files to.
create table tasks (tskID int primary key, tskSubject nvarchar(200), tskAuthor nvarchar(100), tskWorker nvarchar(100));
create table taskFiles (tskID int not null, fileName nvarchar(260) not null, content image);
