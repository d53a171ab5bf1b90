create table dv (dv text, tendv text);
