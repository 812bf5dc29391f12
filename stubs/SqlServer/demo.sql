-- Demo rows for the stand-in's ready "tasks" database.
insert into tasks values (1, 'Сверить остатки склада', 'Иванов', 'Петров');
insert into tasks values (2, 'Подготовить прайс-лист', 'Сидорова', 'Иванов');
